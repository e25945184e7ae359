' Builds the alphabetical opening trial balance in a ListView, one row per account master
' (mastertype 2), from the filter values the caller passes in ReportFilters. It sets up the
' columns and header labels, then builds one SQL query. The query adds each account's v12 value to
' the sum of its tran2 v3 amounts dated before the as-on date, leaving out a set of voucher types.
' Each row's balance goes to the debit or credit column and is added to the running totals in
' Throw_Total_Footer. ReportOptions.reportAbort and tmpentercnt are shared with the rest of the
' module: a set abort flag stops the loop, and both flags are set again on exit.
Partial Public Class AccRepModule

    Sub LoadOpening_Alpha_Trial(ByRef LableHading As Label, ByVal PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)

        ' A second call with Refresh Report ticked, made after ReportReload was already set, does
        ' not rebuild the list. It only sets the finishing flags and hides the progress bar.
        If RefreshReport.Checked = True And ReportReload = True Then
            ReportOptions.tmpentercnt = True
            ReportOptions.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            Exit Sub
        End If
        ReportReload = True

        LableHading.Text = "Opening Trial - Alphabetical"

        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()

        'normally we will only update first 3 labels in the below ie if "header_1,header2header3" are different for every 
        'report then u can update all but default is purposely kept header1,hender2,header3 
        Clear_Report_Header_Footer(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)


        Dim rsMastCol As New ADODB.Recordset

        ' ReportFilters(6) = "Y" adds a parent-group column. That moves the debit and credit
        ' columns from indexes 1 and 2 to indexes 2 and 3, and the row and footer indexes below
        ' follow the same shift.
        If ReportFilters(6) = "Y" Then
            MastList.Columns.Add("AccountName", 310, HorizontalAlignment.Left)
            MastList.Columns.Add("Parent Grp", 300, HorizontalAlignment.Left)
            MastList.Columns.Add("Debit Bal.", 250, HorizontalAlignment.Right)
            MastList.Columns.Add("Credit Bal.", 250, HorizontalAlignment.Right)
        ElseIf ReportFilters(6) = "N" Then
            MastList.Columns.Add("AccountName", 610, HorizontalAlignment.Left)
            MastList.Columns.Add("Debit Bal.", 250, HorizontalAlignment.Right)
            MastList.Columns.Add("Credit Bal.", 250, HorizontalAlignment.Right)
        End If

        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True

        ' Runs after the columns exist, so the saved grid settings for the "OpnTrialAlphabetical"
        ' key apply to the columns just added.
        Load_Grid_Filters("OpnTrialAlphabetical", MastList)

        Dim LedgerItem() As String

        ' Gives eleven slots. Each row clears only slots 0 to 4, but the whole array is passed to
        ' each ListViewItem.
        ReDim LedgerItem(10)
        Clear_Report_Header_Footer(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        If ReportFilters(0) = "ONE" Then
            Lbl_Header4.Text = "AccountName : " & ReportFilters(2)
        ElseIf ReportFilters(0) = "GROUP" Then
            Lbl_Header4.Text = "AccountGroup : " & ReportFilters(1)
        ElseIf ReportFilters(0) = "ALL" Then
            Lbl_Header4.Text = "Account: All Accounts "
        ElseIf ReportFilters(0) = "SELECTED" Then
            Lbl_Header4.Text = "Account: All Selected"
        ElseIf ReportFilters(0) = "CATEGORY" Then
            Lbl_Header4.Text = "AccountCategory : " & ReportFilters(2)
        End If

        ' The as-on date is ReportFilters(3). It goes through isToDate when the company date type
        ' equals DateFormatTag, and is otherwise shown as dd-MM-yyyy.
        If ReportOptions.Comp_CompanyDateType = DateFormatTag Then
            Lbl_Header5.Text = "Report as on : " & isToDate(ReportFilters(3))
        Else
            Lbl_Header5.Text = "Report as on : " & Format(CDate(ReportFilters(3)), "dd-MM-yyyy")
        End If


        Dim MasterString As String = ""

        If ReportFilters(0) = "GROUP" Then
            MasterString = GroupList(ReportFilters(1), False)
        End If
        Dim addStringVchType As String

        addStringVchType = " and Vchtype not in (" & 12 & "," & 13 & "," & 27 & "," & 26 & ",36 "
        ' With the pure-inventory option on, only the types whose feature flag is off are
        ' excluded. With it off, all three are excluded.
        If InventorySettings.AccountingPureInventoryVch = True Then
            If InventorySettings.udtInvPureInventoryDet.EnablePureInvMatIssue = False Then
                addStringVchType = addStringVchType & "," & 11
            End If
            If InventorySettings.udtInvPureInventoryDet.EnablePureInvMatRece = False Then
                addStringVchType = addStringVchType & "," & 4
            End If
            If InventorySettings.udtInvPureInventoryDet.EnablePureInvStkTrans = False Then
                addStringVchType = addStringVchType & "," & 5
            End If
        Else
            addStringVchType = addStringVchType & "," & 11 & "," & 4 & "," & 5
        End If
        addStringVchType = addStringVchType & " ) "
        Dim strQry As String
        ' ReportFilters(4) supplies the expression shown as the account name. The parent group's
        ' name and the transaction sum come from correlated subqueries, so bal is NULL for an
        ' account with no matching tran2 rows.
        strQry = "select code," & ReportFilters(4) & " as nam,v12"
        strQry = strQry & ",(select name from master1 as m where m.code=master1.parentgrp)as parentgrp  "
        strQry = strQry & ",(select sum(v3) from tran2  where tran2.mastercode1=master1.code "
        strQry = strQry & " and dated < " & FormatDateLiteral(CDate(ReportFilters(3)), 0, False) & " "
        strQry = strQry & "" & addStringVchType & "  group by  mastercode1 ) as bal "
        strQry = strQry & " from master1  "
        strQry = strQry & " where mastertype=2  "

        If AccountSettings.CreditBalUnderCrGrp = True Then
            If ReportFilters(7) = "Y" Then
                'CR Bal should come in CR Col
                strQry = strQry & ""
            Else
                strQry = strQry & " and parentgrp not in(117)"
            End If
        End If
        If AccountSettings.DebitBalUnderDrGrp = True Then
            If ReportFilters(8) = "Y" Then
                strQry = strQry & ""
            Else
                strQry = strQry & " and parentgrp not in(116)"
            End If
        End If

        If ReportFilters(0) = "ONE" Then
            ' Single quotes in the name are doubled, so a name such as O'Neil matches literally
            ' against either name or alias.
            strQry = strQry & " and (name='" & Replace(CStr(ReportFilters(2)), "'", "''") & "' or alias='" & Replace(CStr(ReportFilters(2)), "'", "''") & "')"
        ElseIf ReportFilters(0) = "GROUP" Then
            ' The trailing -1 completes the IN list, so an empty group list still gives valid SQL
            ' that matches no parent group.
            strQry = strQry & " and parentgrp in (" & MasterString & " -1) "
        ElseIf ReportFilters(0) = "SELECTED" Then
            strQry = strQry & " and code in (" & ReportOptions.TempSelectedAccount & ") "
        ElseIf ReportFilters(0) = "CATEGORY" Then
            strQry = strQry & " and code in (select mastercode from mastercategory where catecode=" & MasterData.MasterName2Code(ReportFilters(2), 101, 0) & ") "
        End If
        strQry = strQry & " order by name"

        rsMastCol = QueryExecutor.RunSqlQueryReturn(strQry, 1)

        ProgressCounter = 1

        Dim i1 As Long = 0
        Dim crbal As Object
        While rsMastCol.EOF = False
            ' reportAbort is checked on every record. If it is set, the recordset is closed and
            ' the method returns without hiding the progress bar.
            If ReportOptions.reportAbort = True Then
                rsMastCol.Close()
                Exit Sub
            End If

            ' The counter starts at 1, so the last record reaches 100. For example, with 4 records
            ' the bar shows 25, 50, 75, then 100.
            PrgressBar.Value = ProgressCounter / rsMastCol.RecordCount * 100
            ProgressCounter = ProgressCounter + 1
            LedgerItem(0) = ""
            LedgerItem(1) = ""
            LedgerItem(2) = ""
            LedgerItem(3) = ""
            LedgerItem(4) = ""
            ' A NULL sum means the account has no counted transactions before the date, so the
            ' balance is just v12.
            If IsDBNull(rsMastCol.Fields("bal").Value) = False Then
                crbal = rsMastCol.Fields("v12").Value + rsMastCol.Fields("bal").Value

            Else
                crbal = rsMastCol.Fields("v12").Value + 0
            End If

            ' ReportFilters(5) = "Y" lists every account. A zero balance still gets a row with the
            ' name filled in and both amount cells empty.
            If ReportFilters(5) = "Y" Then
                LedgerItem(0) = rsMastCol.Fields("nam").Value
                If ReportFilters(6) = "Y" Then
                    LedgerItem(1) = rsMastCol.Fields("parentgrp").Value
                    ' A negative balance goes in the Debit column as a positive amount. For
                    ' example, v12 = 500 and bal = -800 give crbal = -300, which shows 300 under
                    ' Debit.
                    If crbal < 0 Then
                        LedgerItem(2) = FormatAmount(crbal * -1, DefaultInfoSettings.CurrencyDecimalPlace)
                        ' A blank footer cell is seeded with 0 so that CDbl does not fail on an
                        ' empty string. The running total is then reformatted after each addition.
                        If Len(Trim(Throw_Total_Footer(2))) = 0 Then Throw_Total_Footer(2) = 0
                        ' Totals are rounded to the same places as the cells,
                        ' CurrencyDecimalPlace.
                        Throw_Total_Footer(2) = FormatAmount(CDbl(Throw_Total_Footer(2)) + CDbl(crbal * -1), DefaultInfoSettings.CurrencyDecimalPlace)
                    ElseIf crbal > 0 Then
                        LedgerItem(3) = FormatAmount(crbal, DefaultInfoSettings.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0
                        Throw_Total_Footer(3) = FormatAmount(CDbl(Throw_Total_Footer(3)) + CDbl(crbal), DefaultInfoSettings.CurrencyDecimalPlace)
                    End If
                Else
                    If crbal < 0 Then
                        LedgerItem(1) = FormatAmount(crbal * -1, DefaultInfoSettings.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(1))) = 0 Then Throw_Total_Footer(1) = 0
                        Throw_Total_Footer(1) = FormatAmount(CDbl(Throw_Total_Footer(1)) + CDbl(crbal * -1), DefaultInfoSettings.CurrencyDecimalPlace)
                    ElseIf crbal > 0 Then
                        LedgerItem(2) = FormatAmount(crbal, DefaultInfoSettings.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(2))) = 0 Then Throw_Total_Footer(2) = 0
                        Throw_Total_Footer(2) = FormatAmount(CDbl(Throw_Total_Footer(2)) + CDbl(crbal), DefaultInfoSettings.CurrencyDecimalPlace)
                    End If
                End If
                Dim itmX2 As New ListViewItem(LedgerItem)
                ' The tag holds the account code followed by a semicolon.
                itmX2.Tag = rsMastCol.Fields("code").Value & ";"
                MastList.Items.Add(itmX2)
            Else
                ' Without ReportFilters(5) = "Y", accounts that net to exactly zero are skipped.
                ' They add no row and nothing to the totals.
                If crbal <> 0 Then
                    LedgerItem(0) = rsMastCol.Fields("nam").Value
                    If ReportFilters(6) = "Y" Then
                        LedgerItem(1) = rsMastCol.Fields("parentgrp").Value
                        If crbal < 0 Then
                            LedgerItem(2) = FormatAmount(crbal * -1, DefaultInfoSettings.CurrencyDecimalPlace)
                            If Len(Trim(Throw_Total_Footer(2))) = 0 Then Throw_Total_Footer(2) = 0
                            Throw_Total_Footer(2) = FormatAmount(CDbl(Throw_Total_Footer(2)) + CDbl(crbal * -1), DefaultInfoSettings.CurrencyDecimalPlace)
                        ElseIf crbal > 0 Then
                            LedgerItem(3) = FormatAmount(crbal, DefaultInfoSettings.CurrencyDecimalPlace)
                            If Len(Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0
                            Throw_Total_Footer(3) = FormatAmount(CDbl(Throw_Total_Footer(3)) + CDbl(crbal), DefaultInfoSettings.CurrencyDecimalPlace)
                        End If
                    Else
                        If crbal < 0 Then
                            LedgerItem(1) = FormatAmount(crbal * -1, DefaultInfoSettings.CurrencyDecimalPlace)
                            If Len(Trim(Throw_Total_Footer(1))) = 0 Then Throw_Total_Footer(1) = 0
                            Throw_Total_Footer(1) = FormatAmount(CDbl(Throw_Total_Footer(1)) + CDbl(crbal * -1), DefaultInfoSettings.CurrencyDecimalPlace)
                        ElseIf crbal > 0 Then
                            LedgerItem(2) = FormatAmount(crbal, DefaultInfoSettings.CurrencyDecimalPlace)
                            If Len(Trim(Throw_Total_Footer(2))) = 0 Then Throw_Total_Footer(2) = 0
                            Throw_Total_Footer(2) = FormatAmount(CDbl(Throw_Total_Footer(2)) + CDbl(crbal), DefaultInfoSettings.CurrencyDecimalPlace)
                        End If
                    End If
                    Dim itmX2 As New ListViewItem(LedgerItem)
                    itmX2.Tag = rsMastCol.Fields("code").Value & ";"
                    MastList.Items.Add(itmX2)
                End If
            End If
            rsMastCol.MoveNext()
        End While
        rsMastCol.Close()
        ' A completed run sets the same two flags as the early exit at the top.
        ReportOptions.tmpentercnt = True
        ReportOptions.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub

End Class
