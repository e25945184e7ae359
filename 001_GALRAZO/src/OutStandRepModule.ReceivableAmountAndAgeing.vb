' Fills the shared report ListView with receivables: two amount views list accounts whose balance
' is negative, shown as a positive figure, and an ageing entry point resets the screen and
' delegates. LoadAmountReceivables reads the latest running balance from TB_AccountLedger.
' LoadAmountReceivables_69 instead rebuilds the balance from the master1 opening value plus tran2
' postings, and applies the sign test in code. Each method begins with the same ReportReload
' guard, builds columns whose positions move with the group and mobile options, and keeps one
' footer total per column index in Throw_Total_Footer.
Imports System.Windows.Forms
Partial Public Class OutStandRepModule

    ''' <summary>
    ''' Follows the payables amount view with the sign reversed. Only balances below 0, or also at 0
    ''' when Item(9) is "Y", are listed, and each one is negated for display and for the totals.
    ''' Example: a latest balance of -1500 shows as 1500 and adds 1500 to the footer.
    ''' </summary>
    Public Sub LoadAmountReceivables(ByRef LableHading As System.Windows.Forms.Label, _
                                     ByRef PrgressBar As System.Windows.Forms.ProgressBar, _
                                     ByRef MastList As System.Windows.Forms.ListView, _
                                     ByRef ReportFilters As System.Collections.ArrayList, _
                                     ByRef Throw_Total_Footer() As String, _
                                     ByRef Lbl_Header2 As System.Windows.Forms.Label, _
                                     ByRef Lbl_Header3 As System.Windows.Forms.Label, _
                                     ByRef Lbl_Header4 As System.Windows.Forms.Label, _
                                     ByRef Lbl_Header5 As System.Windows.Forms.Label, _
                                     ByRef Lbl_Footer1 As System.Windows.Forms.Label, _
                                     ByRef Lbl_Footer2 As System.Windows.Forms.Label, _
                                     ByRef Lbl_Footer3 As System.Windows.Forms.Label, _
                                     ByRef Lbl_Footer4 As System.Windows.Forms.Label, _
                                     ByRef SelectedMaster() As String, _
                                     ByRef RefreshReport As CheckBox, _
                                     ByRef ReportReload As Boolean)
        Dim tmpcnt As Long
        ' A call made with the refresh box ticked, after a load has already set ReportReload, does
        ' not reload. It marks the report finished, hides the progress bar and leaves the current
        ' rows in place.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            Exit Sub
        End If
        ' ReportReload is ByRef, so the caller sees that a load has run, and the next
        ' refresh-ticked call takes the early return.
        ReportReload = True
        LableHading.Text = "Amount Receivable"
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()

        Call Init_Header_Footer(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        Dim Branch_Query As String = ""
        ' With multi-branch on, the condition is branchcode 0 unless a named branch is chosen with
        ' ReportBranchGroup ONE or GROUP. "ALL" keeps branchcode 0, and multi-branch off adds no
        ' condition.
        If CompanyProperty.EnableMultiBranch Then
            Branch_Query = " and branchcode = 0 "
            If Not AppGlobals.ReportBranchName = "ALL" Then
                If AppGlobals.ReportBranchGroup = "ONE" Then
                    Branch_Query = " and branchcode = " & MasterData.MasterName2Code(AppGlobals.ReportBranchName, 24, 0)
                ElseIf AppGlobals.ReportBranchGroup = "GROUP" Then
                    Branch_Query = " and branchcode = " & MasterData.MasterName2Code(AppGlobals.ReportBranchName, 23, 0)
                End If
            End If
        End If

        ' The column order is Account name, the optional Account Group (Item(6) "Y"), Balance, and
        ' the optional Mob. No. (Item(5) "Y"). AutoSizeColumn runs only after all of them have
        ' been added.
        MastList.Columns.Add("AccountName", 530, HorizontalAlignment.Left)
        If ReportFilters.Item(6) = "Y" Then MastList.Columns.Add("Account Group", 130, HorizontalAlignment.Left)
        MastList.Columns.Add("Balance", 150, HorizontalAlignment.Right)
        If ReportFilters.Item(5) = "Y" Then MastList.Columns.Add("Mob. No.", 150, HorizontalAlignment.Left)
        Call AutoSizeColumn(MastList)
        Call ListView_Single_Click("AmountReceivables", MastList)
        ' At most four of these cells are used, one for each possible column.
        Dim tmpdata(20) As String
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        ' ReportFilters.Item(3) is the As On date. It is shown through StringtoDate for the
        ' ComAndEngConst date type, and as dd-MM-yyyy otherwise.
        If AppGlobals.Comp_CompanyDateType = ComAndEngConst Then
            Lbl_Header2.Text = "As On : " & StringtoDate(CDate(ReportFilters.Item(3)))
        Else
            Lbl_Header2.Text = "As On : " & Strings.Format(CType(ReportFilters.Item(3), Date), "dd-MM-yyyy")
        End If
        If ReportFilters.Item(0) = "ONE" Then
            Lbl_Header3.Text = "AccountName : " & ReportFilters.Item(2)
        ElseIf ReportFilters.Item(0) = "GROUP" Then
            Lbl_Header3.Text = "AccountGroup Name : " & ReportFilters.Item(1)
        ElseIf ReportFilters.Item(0) = "SELECTED" Then
            Lbl_Header3.Text = "Selected Accounts"
        ElseIf ReportFilters.Item(0) = "CATEGORY" Then
            Lbl_Header3.Text = "AccountCATEGORY : " & ReportFilters.Item(2)
        End If
        Dim SqlStr As String
        Dim rs As New ADODB.Recordset


        ' The query is wrapped as derived table v so that the outer WHERE clause can test the
        ' computed bal1 alias.
        SqlStr = "select * from ( "
        ' ReportFilters.Item(4) is spliced in as the master1 column used for the display name.
        ' m.name is kept as accname2 for the row tag.
        SqlStr = SqlStr & " Select DISTINCT t.MasterCode1 As pcode,m." & ReportFilters.Item(4) & " As accname1,m.name As accname2,m1.name As accgrp ,m.t18 As mobno1, "
        ' bal1 is the BalAmt2 of the account's latest ledger row on or before the As On date. It
        ' carries no branch condition, so the branch filter only affects which accounts are
        ' listed.
        SqlStr = SqlStr & " ( Select TOP 1 a.BalAmt2 FROM TB_AccountLedger As a WHERE a.MasterCode1 = t.MasterCode1 and a.Date <= " & GetDateFormat(CDate(ReportFilters.Item(3)), 0, False) & " ORDER BY a.Date DESC) As bal1 "
        SqlStr = SqlStr & " FROM ((TB_AccountLedger As t "
        SqlStr = SqlStr & " left join master1 As m On m.code = t.mastercode1 ) "
        SqlStr = SqlStr & " left join master1 As m1 On m1.code = t.ParentCode ) "


        SqlStr = SqlStr & " where Date <= " & GetDateFormat(CDate(ReportFilters.Item(3)), 0, False) & Branch_Query
        ' ONE resolves the account name to a code, GROUP uses the helper's parent-code list closed
        ' with -1, SELECTED uses TempSelectedAccount as given, and CATEGORY goes through
        ' mastercategory. Any other mode falls back to the groups built from the two group names.
        If ReportFilters.Item(0) = "ONE" Then
            SqlStr = SqlStr & " and t.MasterCode1 in (" & MasterData.MasterName2Code(CStr(ReportFilters.Item(2)), 2, 0) & ")"
        ElseIf ReportFilters.Item(0) = "GROUP" Then
            SqlStr = SqlStr & " and t.ParentCode   in (" & PassMasterGroup1(CStr(ReportFilters.Item(1)), False) & "-1)  "
        ElseIf ReportFilters.Item(0) = "SELECTED" Then
            SqlStr = SqlStr & " and  t.MasterCode1 in (" & AppGlobals.TempSelectedAccount & ") "
        ElseIf ReportFilters.Item(0) = "CATEGORY" Then
            SqlStr = SqlStr & " and t.MasterCode1 in (select mastercode from mastercategory where catecode=" & MasterData.MasterName2Code(CStr(ReportFilters.Item(2)), 101, 0) & ") "
        Else
            SqlStr = SqlStr & " and  t.ParentCode in (" & PassMasterGroup1("Sundry Debtors", False) & " " & PassMasterGroup1("Sundry Creditors", False) & "  -1)  "
        End If
        ' The GROUP BY lists every non-aggregate column plus ParentCode and BalAmt2. bal1 depends
        ' only on the account, so DISTINCT still collapses the output to one row per account and
        ' parent group.
        SqlStr = SqlStr & "    group by ParentCode,MasterCode1,m." & ReportFilters.Item(4) & ",m.name,m1.name,m.t18,BalAmt2 "
        SqlStr = SqlStr & " )  v "

        ' When Item(9) is "Y", zero balances are also kept; otherwise only negative balances pass.
        ' Example: balances of -300, 0 and 50 give two rows with "Y" and one without; 50 is never
        ' listed.
        If ReportFilters.Item(9) = "Y" Then
            SqlStr = SqlStr & " where bal1 <= 0  "
        Else
            SqlStr = SqlStr & " where bal1 < 0  "
        End If
        SqlStr = SqlStr & " order by v.accname1"

        rs = QueryExecutor.RunSqlQueryReturn(SqlStr, 1)
        tmpcnt = 1
        Dim lvitm As System.Windows.Forms.ListViewItem
        Dim TotalRow As Integer = 0
        Dim tmpstring As String = ""
        Dim CrDrTmp As Double = 0
        ' BeginUpdate is matched by EndUpdate on both exits: the abort exit and the normal end.
        MastList.BeginUpdate()
        While Not rs.EOF
            ' On abort the method ends the update and returns at once. No totals row is built, the
            ' progress bar stays visible, and the finishing flags below are not set.
            If AppGlobals.reportAbort = True Then
                MastList.EndUpdate()
                Exit Sub
            End If
            ' tmpcnt starts at 1 so that the last record sets the bar to 100.
            PrgressBar.Value = tmpcnt / rs.RecordCount * 100
            tmpcnt = tmpcnt + 1
            ' The first four cells are blanked, which covers every column this report can have.
            tmpdata(0) = "" : tmpdata(1) = "" : tmpdata(2) = "" : tmpdata(3) = ""
            TotalRow = 0
            tmpdata(TotalRow) = rs.Fields("accname1").Value
            TotalRow = TotalRow + 1
            If ReportFilters.Item(6) = "Y" Then
                tmpdata(TotalRow) = rs.Fields("accgrp").Value
                TotalRow = TotalRow + 1
            End If
            ' bal1 is 0 or below here, so multiplying by -1 gives a non-negative figure, both for
            ' the cell and for the footer total.
            tmpdata(TotalRow) = FormatAmount(CType(rs.Fields("bal1").Value * -1, Double), DefaultInfoSettings.CurrencyDecimalPlace)

            ' A blank footer cell becomes 0 so that the Double conversion on the next line has a
            ' number to read.
            If Strings.Len(Strings.Trim(Throw_Total_Footer(TotalRow))) = 0 Then
                Throw_Total_Footer(TotalRow) = 0
            End If
            Throw_Total_Footer(TotalRow) = FormatAmount(CType(Throw_Total_Footer(TotalRow), Double) + CType(rs.Fields("bal1").Value * -1, Double), DefaultInfoSettings.CurrencyDecimalPlace)
            TotalRow = TotalRow + 1

            If ReportFilters.Item(5) = "Y" Then
                ' A NULL mobile number leaves the cell blank, but TotalRow still advances.
                If Not IsDBNull(rs.Fields("mobno1").Value) Then
                    tmpdata(TotalRow) = rs.Fields("mobno1").Value
                End If
                TotalRow = TotalRow + 1
            End If

            ' MakeEntryInListView gets the row cells and the account code (pcode) before the row
            ' itself is added.
            Call MakeEntryInListView(MastList, tmpdata, rs.Fields("pcode").Value, 1, 1, 1, 0)

            lvitm = New System.Windows.Forms.ListViewItem(tmpdata)
            ' The tag fields are: Ledger, ONE, an empty field, the master1 name, the books-from
            ' value, the As On date, Item(4), the label "Single Account (Auto)" and nine N flags.
            lvitm.Tag = "Ledger" & ";" & "ONE" & ";" & "" & ";" & rs.Fields("accname2").Value & ";" & AppGlobals.Comp_BooksFrom_Roman & ";" & ReportFilters.Item(3) & ";" & ReportFilters.Item(4) & ";" & "Single Account (Auto)" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";"
            MastList.Items.Add(lvitm)
            rs.MoveNext()
        End While
        ' The returned array replaces the caller's footer array through the ByRef parameter. This
        ' happens only when the loop ends without an abort.
        Throw_Total_Footer = MakeTotalFooter(MastList, Throw_Total_Footer)
        MastList.EndUpdate()
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub


    ''' <summary>
    ''' Shows the same screen as LoadAmountReceivables, but the balance comes from master1 and
    ''' tran2: the opening value v12 plus the sum of v8 up to the As On date. No branch condition is
    ''' applied and Item(9) is not read, so zero balances never appear.
    ''' </summary>
    Public Sub LoadAmountReceivables_69(ByRef LableHading As System.Windows.Forms.Label, _
                                     ByRef PrgressBar As System.Windows.Forms.ProgressBar, _
                                     ByRef MastList As System.Windows.Forms.ListView, _
                                     ByRef ReportFilters As System.Collections.ArrayList, _
                                     ByRef Throw_Total_Footer() As String, _
                                     ByRef Lbl_Header2 As System.Windows.Forms.Label, _
                                     ByRef Lbl_Header3 As System.Windows.Forms.Label, _
                                     ByRef Lbl_Header4 As System.Windows.Forms.Label, _
                                     ByRef Lbl_Header5 As System.Windows.Forms.Label, _
                                     ByRef Lbl_Footer1 As System.Windows.Forms.Label, _
                                     ByRef Lbl_Footer2 As System.Windows.Forms.Label, _
                                     ByRef Lbl_Footer3 As System.Windows.Forms.Label, _
                                     ByRef Lbl_Footer4 As System.Windows.Forms.Label, _
                                     ByRef SelectedMaster() As String, _
                                     ByRef RefreshReport As CheckBox, _
                                     ByRef ReportReload As Boolean)
        Dim tmpcnt As Long
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            Exit Sub
        End If
        ReportReload = True
        LableHading.Text = "Amount Receivable"
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()
        Call Init_Header_Footer(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        MastList.Columns.Add("AccountName", 530, HorizontalAlignment.Left)
        If ReportFilters.Item(6) = "Y" Then MastList.Columns.Add("Account Group", 130, HorizontalAlignment.Left)
        MastList.Columns.Add("Balance", 150, HorizontalAlignment.Right)
        If ReportFilters.Item(5) = "Y" Then MastList.Columns.Add("Mob. No.", 150, HorizontalAlignment.Left)
        Call ListView_Single_Click("AmountReceivables", MastList)
        Dim tmpdata(20) As String
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        If AppGlobals.Comp_CompanyDateType = ComAndEngConst Then
            Lbl_Header2.Text = "As On : " & StringtoDate(CDate(ReportFilters.Item(3)))
        Else
            Lbl_Header2.Text = "As On : " & Strings.Format(CType(ReportFilters.Item(3), Date), "dd-MM-yyyy")
        End If
        If ReportFilters.Item(0) = "ONE" Then
            Lbl_Header3.Text = "AccountName : " & ReportFilters.Item(2)
        ElseIf ReportFilters.Item(0) = "GROUP" Then
            Lbl_Header3.Text = "AccountGroup Name : " & ReportFilters.Item(1)
        ElseIf ReportFilters.Item(0) = "SELECTED" Then
            Lbl_Header3.Text = "Selected Accounts"
        ElseIf ReportFilters.Item(0) = "CATEGORY" Then
            Lbl_Header3.Text = "AccountCATEGORY : " & ReportFilters.Item(2)
        End If
        Dim SqlStr As String
        Dim rs As New ADODB.Recordset
        ' When an account has no qualifying tran2 rows by the date, trnbal is NULL and bal1 falls
        ' back to the opening value alone. Example: an opening of -800 with no postings gives
        ' -800; with postings summing to 300 it gives -500.
        SqlStr = "select code,accname1,iif(trnbal is null,opnbal1,(opnbal1+trnbal)) as bal1,t18 as mobno1,accgrp from "
        SqlStr = SqlStr & " (select code,"
        ' ReportFilters.Item(4) is spliced in as a master1 column name for the displayed account
        ' name.
        SqlStr = SqlStr & ReportFilters.Item(4) & " as accname1 ,v12 as opnbal1,t18 ,"
        SqlStr = SqlStr & " (select name from master1 as m where m.code=master1.parentgrp) as accgrp,"
        SqlStr = SqlStr & " (select sum(v8) from tran2 where mastercode1=master1.code"
        SqlStr = SqlStr & " and dated <= " & GetDateFormat(CDate(ReportFilters.Item(3)), 0, False) & "" & ""
        ' When Item(7) is "N", postings count only if their voucher's tran1 row has v21 = 0, or if
        ' their vchcode is 0. Any other value counts every posting up to the date.
        If ReportFilters.Item(7) = "N" Then
            SqlStr = SqlStr & " and ( vchcode in(select m.vchcode from tran1 as m where m.v21=0) or vchcode=0)  "
        End If
        ' Only mastertype 2 rows of master1 are listed. The selection mode below narrows them
        ' further by code.
        SqlStr = SqlStr & " ) as trnbal from master1 where mastertype=2 "
        ' GROUP and the fallback mode select codes through each account's parentgrp in master1,
        ' instead of through a ledger row's ParentCode.
        If ReportFilters.Item(0) = "ONE" Then
            SqlStr = SqlStr & " and code in (" & MasterData.MasterName2Code(CStr(ReportFilters.Item(2)), 2, 0) & ")"
        ElseIf ReportFilters.Item(0) = "GROUP" Then
            SqlStr = SqlStr & " and code in (select m.code from master1 as m where m.parentgrp in (" & PassMasterGroup1(CStr(ReportFilters.Item(1)), False) & "-1) ) "
        ElseIf ReportFilters.Item(0) = "SELECTED" Then
            SqlStr = SqlStr & " and code in (" & AppGlobals.TempSelectedAccount & ") "
        ElseIf ReportFilters.Item(0) = "CATEGORY" Then
            SqlStr = SqlStr & " and code in (select mastercode from mastercategory where catecode=" & MasterData.MasterName2Code(CStr(ReportFilters.Item(2)), 101, 0) & ") "
        Else
            SqlStr = SqlStr & " and code in (select m.code from master1 as m where m.parentgrp in (" & PassMasterGroup1("Sundry Debtors", False) & " " & PassMasterGroup1("Sundry Creditors", False) & "  -1) ) "
        End If
        SqlStr = SqlStr & " ) as v order by accname1 "

        rs = QueryExecutor.RunSqlQueryReturn(SqlStr, 1)
        tmpcnt = 1
        Dim lvitm As System.Windows.Forms.ListViewItem
        Dim TotalRow As Integer = 0
        Dim tmpstring As String = ""
        Dim CrDrTmp As Double = 0
        ' No BeginUpdate is made for this loop, and no totals row is built after it.
        While Not rs.EOF
            ' On abort the method returns at once, with the progress bar still visible and the
            ' finishing flags not set.
            If AppGlobals.reportAbort = True Then
                Exit Sub
            End If
            ' The bar advances for every record, including the records the sign test below skips.
            PrgressBar.Value = tmpcnt / rs.RecordCount * 100
            tmpcnt = tmpcnt + 1
            tmpdata(0) = "" : tmpdata(1) = "" : tmpdata(2) = "" : tmpdata(3) = ""
            TotalRow = 0
            ' Only a bal1 below 0 gives a row. Zero and positive balances are skipped here,
            ' because the query itself has no sign condition.
            If rs.Fields("bal1").Value < 0 Then
                tmpdata(TotalRow) = rs.Fields("accname1").Value
                TotalRow = TotalRow + 1
                If ReportFilters.Item(6) = "Y" Then
                    tmpdata(TotalRow) = rs.Fields("accgrp").Value
                    TotalRow = TotalRow + 1
                End If
                ' The amount and its footer total are formatted with 2 decimal places, not with
                ' the currency setting.
                tmpdata(TotalRow) = FormatAmount(CType(rs.Fields("bal1").Value * -1, Double), 2)

                If Strings.Len(Strings.Trim(Throw_Total_Footer(TotalRow))) = 0 Then
                    Throw_Total_Footer(TotalRow) = 0
                End If
                Throw_Total_Footer(TotalRow) = FormatAmount(CType(Throw_Total_Footer(TotalRow), Double) + CType(rs.Fields("bal1").Value * -1, Double), 2)
                TotalRow = TotalRow + 1

                If ReportFilters.Item(5) = "Y" Then
                    If Not IsDBNull(rs.Fields("mobno1").Value) Then
                        tmpdata(TotalRow) = rs.Fields("mobno1").Value
                    End If
                    TotalRow = TotalRow + 1
                End If
                lvitm = New System.Windows.Forms.ListViewItem(tmpdata)
                ' This tag puts accname1, the Item(4) display name, in the fourth field, where
                ' LoadAmountReceivables puts the master1 name.
                lvitm.Tag = "Ledger" & ";" & "ONE" & ";" & "" & ";" & rs.Fields("accname1").Value & ";" & AppGlobals.Comp_BooksFrom_Roman & ";" & ReportFilters.Item(3) & ";" & ReportFilters.Item(4) & ";" & "Single Account (Auto)" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";"
                MastList.Items.Add(lvitm)
            End If
            rs.MoveNext()
        End While
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Clears the list, columns and heading, and runs Init_Header_Footer. It then delegates: ONE
    ''' goes to AgeingReceivablesOne, and every other mode goes to AgeingReceivablesAll. Both
    ''' receive the same ByRef controls, filters and footer array.
    ''' </summary>
    Public Sub LoadAgeingReceivables(ByRef LableHading As System.Windows.Forms.Label, _
                                     ByRef PrgressBar As System.Windows.Forms.ProgressBar, _
                                     ByRef MastList As System.Windows.Forms.ListView, _
                                     ByRef ReportFilters As System.Collections.ArrayList, _
                                     ByRef Throw_Total_Footer() As String, _
                                     ByRef Lbl_Header2 As System.Windows.Forms.Label, _
                                     ByRef Lbl_Header3 As System.Windows.Forms.Label, _
                                     ByRef Lbl_Header4 As System.Windows.Forms.Label, _
                                     ByRef Lbl_Header5 As System.Windows.Forms.Label, _
                                     ByRef Lbl_Footer1 As System.Windows.Forms.Label, _
                                     ByRef Lbl_Footer2 As System.Windows.Forms.Label, _
                                     ByRef Lbl_Footer3 As System.Windows.Forms.Label, _
                                     ByRef Lbl_Footer4 As System.Windows.Forms.Label, _
                                     ByRef SelectedMaster() As String, _
                                     ByRef RefreshReport As CheckBox, _
                                     ByRef ReportReload As Boolean)
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            Exit Sub
        End If
        ReportReload = True
        LableHading.Text = "Ageing Receivables"
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()
        Call Init_Header_Footer(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        If ReportFilters.Item(0) = "ONE" Then
            AgeingReceivablesOne(LableHading, PrgressBar, MastList, ReportFilters, Throw_Total_Footer, Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, SelectedMaster, RefreshReport, ReportReload)
        Else
            AgeingReceivablesAll(LableHading, PrgressBar, MastList, ReportFilters, Throw_Total_Footer, Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, SelectedMaster, RefreshReport, ReportReload)
        End If

    End Sub

End Class
