' Builds a grouped opening trial balance in a ListView. For each account group it adds up the
' opening figure and the earlier transaction total of every ledger under it, then shows the net as
' either a debit or a credit row. One filter chooses between top-level groups, whose ledger
' parents come from CompTxt, and all groups with only their direct ledgers. Another filter sets
' the cut-off, either a typed date or a month name counted from the start of the books. Debit and
' credit totals build up as text in Throw_Total_Footer, and the ReportReload and ReportState flags
' guard against re-entry and let the load stop between groups.
Partial Public Class AccRepModule

    ''' <summary>
    ''' ReportFilters is read by position: 0 is the mode ("as on Date" or not), 1 is a month name, 2
    ''' is a date, 3 is the group scope, 4 is "Y" to list zero-balance groups, and 5 and 6 are "Y"
    ''' to keep ledgers under parent groups 117 and 116 when the matching account setting is on.
    ''' </summary>
    Public Sub LoadOpening_Grp_Trial(ByRef LableHading As Label, ByVal PrgressBar As System.Windows.Forms.ProgressBar, ByRef MastList As System.Windows.Forms.ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As System.Windows.Forms.CheckBox, ByRef ReportReload As Boolean)
        ' If the refresh box is ticked and a load has already run, only the completion flags are
        ' set and the progress bar is hidden, so the list keeps its earlier contents.
        If RefreshReport.Checked = True And ReportReload = True Then
            ReportState.tmpentercnt = True
            ReportState.ReportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            Exit Sub
        End If

        ' The caller's flag stays True after return, so while RefreshReport is ticked, the next
        ' call takes the early exit above.
        ReportReload = True

        LableHading.Text = "Trial Balance - Grouped"
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()

        Call BlankLables(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        Dim MasterRs As ADODB.Recordset
        Dim DatRs As ADODB.Recordset
        Dim sqlstring As String
        Dim strings() As String
        Dim i As Integer
        Dim DeptString As String
        Dim DeptMastTrackCode As String
        Dim item As ListViewItem
        Dim BalDated As String
        Dim Balance As Object
        Dim cntr As Integer
        Dim BalAmt As Object
        Dim balquery As String

        Dim FDate As Date
        MasterRs = New ADODB.Recordset

        MastList.Columns.Add("Group Name", 510, HorizontalAlignment.Left)
        MastList.Columns.Add("Debit Balance", 300, HorizontalAlignment.Right)
        MastList.Columns.Add("Credit Balance", 300, HorizontalAlignment.Right)
        MastList.View = System.Windows.Forms.View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        Call LoadListView("OpnTrialGrouped", MastList)
        ' A single array is reused for every row. ListViewItem turns each of its eleven elements
        ' into a subitem, and only the first three have visible columns.
        ReDim strings(10)

        Call BlankLables(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        Balance = 0
        ' The header shows the typed date in the "as on Date" mode, and the bare month name
        ' otherwise.
        If ReportFilters(0) = "as on Date" Then
            If ReportState.Comp_CompanyDateType = DateFormatTag Then
                Lbl_Header5.Text = "Report as on : " & BSDateString(CDate(ReportFilters(2)))
            Else
                Lbl_Header5.Text = "Report as on : " & Format(CDate(ReportFilters(2)), "dd-MM-yyyy")
            End If
        Else
            Lbl_Header5.Text = "Report as on : " & ReportFilters(1)
        End If
        ' Voucher types 12, 13, 27, 26 and 36 are always excluded. If all three pure-inventory
        ' options are disabled, the clause becomes " and Vchtype not in (12,13,27,26,36 ,11,4,5 )
        ' ".
        DeptString = " and Vchtype not in (" & 12 & "," & 13 & "," & 27 & "," & 26 & ",36 "
        ' With pure-inventory vouchers on, types 11, 4 and 5 are each excluded only when their own
        ' enable flag is False. With it off, all three are excluded.
        If InventorySettings.AccountingPureInventoryVch = True Then
            If InventorySettings.udtInvPureInventoryDet.EnablePureInvMatIssue = False Then
                DeptString = DeptString & "," & 11
            End If
            If InventorySettings.udtInvPureInventoryDet.EnablePureInvMatRece = False Then
                DeptString = DeptString & "," & 4
            End If
            If InventorySettings.udtInvPureInventoryDet.EnablePureInvStkTrans = False Then
                DeptString = DeptString & "," & 5
            End If
        Else
            DeptString = DeptString & "," & 11 & "," & 4 & "," & 5
        End If


        DeptString = DeptString & " ) "
        ' Only groups with parentgrp=0 are listed here. Their ledgers are found through the parent
        ' list that CompTxt builds from the group name.
        If ReportFilters(3) = "Only Primary Group" Then


            sqlstring = " select code, name from master1 where mastertype=1 and parentgrp=0 order by name"
            MasterRs = QueryExecutor.RunSqlQueryReturn(sqlstring, 1)
            ' ProgressCounter is a field outside this method and is reset to 1 before each loop.
            ProgressCounter = 1
            While Not MasterRs.EOF
                ' Abort is only checked at the start of each group. The exit closes MasterRs but
                ' leaves the progress bar visible.
                If ReportState.ReportAbort = True Then
                    MasterRs.Close()
                    Exit Sub
                End If
                ' The counter starts at 1, so with 4 groups the bar reads 25, 50, 75 and then 100
                ' on the last group.
                PrgressBar.Value = (ProgressCounter / MasterRs.RecordCount) * 100
                ProgressCounter = ProgressCounter + 1
                ' Each row fills only the name and one amount column, so the reused slots are
                ' cleared first, or the previous group's amount would carry over.
                strings(0) = ""
                strings(1) = ""
                strings(2) = ""

                ' Balance is late-bound and reset for each group, so the sums below never mix
                ' groups.
                Balance = 0
                ' CompTxt's text is spliced directly in front of "-1" inside the parentgrp IN list
                ' below.
                DeptMastTrackCode = CompTxt(MasterRs.Fields("name").Value, False)
                DatRs = New ADODB.Recordset
                If ReportFilters(0) = "as on Date" Then

                    ' There is one row per ledger: v12 plus a correlated sum of v3 over tran2
                    ' dated strictly before the cut-off, filtered by the voucher-type clause.
                    balquery = " select v12 "

                    balquery = balquery & " ,(select sum(v3) from tran2  where  tran2.mastercode1=master1.code "
                    balquery = balquery & " and dated < " & FormatDate(CDate(ReportFilters(2)), 0, False) & ""
                    balquery = balquery & " " & DeptString & "   group by  mastercode1 ) as bal"
                    balquery = balquery & " from master1 where mastertype=2 and parentgrp in (" & DeptMastTrackCode & "-1) "
                    ' When a balance-regrouping setting is on, ledgers under parent group 117
                    ' (credit) or 116 (debit) are dropped unless filter 5 or 6 is "Y". The "Y"
                    ' branch adds only a space.
                    If AccountSettings.CreditBalUnderCrGrp = True Then
                        If ReportFilters(5) = "Y" Then
                            balquery = balquery & " "
                        Else
                            balquery = balquery & " and parentgrp not in(117)"

                        End If
                    End If
                    If AccountSettings.DebitBalUnderDrGrp = True Then
                        If ReportFilters(6) = "Y" Then
                            balquery = balquery & " "
                        Else
                            balquery = balquery & " and parentgrp not in(116)"
                        End If

                    End If

                Else
                    ' The month cut-off is found by stepping forward from Comp_BooksFrom. If books
                    ' start on 1 April and the filter is "June", cntr=2 matches and gives "dated <
                    ' 1 June", the balance before that month.
                    BalDated = ""
                    FDate = ReportState.Comp_BooksFrom
                    ' Only the first twelve months from the books' start are searched, and the
                    ' first name match wins.
                    For cntr = 0 To 11
                        If ReportFilters(1) = MonthName(Month(DateAdd(DateInterval.Month, cntr, FDate))) Then
                            ' The date goes in through FormatDate, as in the as-on-date query.
                            BalDated = " dated < " & FormatDate(DateAdd(DateInterval.Month, cntr, FDate), 0, False) & " "
                            Exit For
                        End If
                    Next

                    balquery = " select v12 "

                    balquery = balquery & " ,(select sum(v3) from tran2  where  tran2.mastercode1=master1.code and " & BalDated & " " & DeptString & "  group by  mastercode1 ) as bal"
                    balquery = balquery & "  from master1 where mastertype=2 and parentgrp in (" & DeptMastTrackCode & "-1) "
                    If AccountSettings.CreditBalUnderCrGrp = True Then
                        If ReportFilters(5) = "Y" Then
                            balquery = balquery & " "
                        Else
                            balquery = balquery & " and parentgrp not in(117)"

                        End If
                    End If
                    If AccountSettings.DebitBalUnderDrGrp = True Then
                        If ReportFilters(6) = "Y" Then
                            balquery = balquery & " "
                        Else
                            balquery = balquery & " and parentgrp not in(116)"
                        End If

                    End If
                End If

                DatRs = QueryExecutor.RunSqlQueryReturn(balquery, 1)

                ' A ledger with no qualifying transactions yields a NULL subquery, which counts as
                ' 0. Its v12 is still added, so e.g. v12 -500 plus bal -200 adds -700.
                While Not DatRs.EOF
                    If Not IsDBNull(DatRs.Fields("bal").Value) Then
                        BalAmt = DatRs.Fields("bal").Value
                    Else
                        BalAmt = 0
                    End If
                    Balance = Balance + DatRs.Fields("v12").Value + BalAmt
                    DatRs.MoveNext()
                End While
                DatRs.Close()

                ' Filter 4 set to "Y" lists every group. A zero-balance group then gets a row with
                ' the name and both amount columns blank, and the footers stay unchanged.
                If ReportFilters(4) = "Y" Then
                    strings(0) = MasterRs.Fields("name").Value
                    ' A negative net goes to the Debit Balance column as a positive number and a
                    ' positive net goes to Credit Balance. For example, -700 is shown as 700 under
                    ' Debit.
                    If Balance < 0 Then
                        strings(1) = FormatAmount2(Balance * -1, DefaultInfoSettings.CurrencyDecimalPlace)

                        ' The footer slot may arrive blank after BlankLables, so it is seeded with
                        ' 0 before CDbl reads it.
                        If Len(Trim(Throw_Total_Footer(1))) = 0 Then
                            Throw_Total_Footer(1) = 0
                        End If

                        ' The running total is formatted to CurrencyDecimalPlace, as the rows are.
                        Throw_Total_Footer(1) = FormatAmount2(CDbl(Throw_Total_Footer(1)) + CDbl(Balance * -1), DefaultInfoSettings.CurrencyDecimalPlace)


                    ElseIf Balance > 0 Then
                        ' The credit total follows the same pattern: it is kept as formatted text
                        ' and read back with CDbl on each addition, so FormatAmount2's output has
                        ' to stay parseable by CDbl.
                        strings(2) = FormatAmount2(Balance, DefaultInfoSettings.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(2))) = 0 Then
                            Throw_Total_Footer(2) = 0
                        End If
                        Throw_Total_Footer(2) = FormatAmount2(CDbl(Throw_Total_Footer(2)) + CDbl(Balance), DefaultInfoSettings.CurrencyDecimalPlace)
                    End If
                    item = New ListViewItem(strings)
                    ' The tag starts with "GrpOpenGrpBal;", then the group name and every filter
                    ' value, each ending in ";". For example, "GrpOpenGrpBal;Capital;as on
                    ' Date;...;" lets the row carry the context it was built with.
                    item.Tag = "GrpOpenGrpBal;" & MasterRs.Fields("name").Value & ";"

                    For i = 0 To ReportFilters.Count - 1
                        item.Tag = item.Tag & ReportFilters(i) & ";"
                    Next

                    MastList.Items.Add(item)
                Else
                    ' Without filter 4, groups netting exactly zero get no row and add nothing to
                    ' the footers.
                    If Balance <> 0 Then


                        strings(0) = MasterRs.Fields("name").Value
                        If Balance < 0 Then
                            strings(1) = FormatAmount2(Balance * -1, DefaultInfoSettings.CurrencyDecimalPlace)

                            If Len(Trim(Throw_Total_Footer(1))) = 0 Then
                                Throw_Total_Footer(1) = 0
                            End If

                            Throw_Total_Footer(1) = FormatAmount2(CDbl(Throw_Total_Footer(1)) + CDbl(Balance * -1), DefaultInfoSettings.CurrencyDecimalPlace)


                        ElseIf Balance > 0 Then
                            strings(2) = FormatAmount2(Balance, DefaultInfoSettings.CurrencyDecimalPlace)
                            If Len(Trim(Throw_Total_Footer(2))) = 0 Then
                                Throw_Total_Footer(2) = 0
                            End If
                            Throw_Total_Footer(2) = FormatAmount2(CDbl(Throw_Total_Footer(2)) + CDbl(Balance), DefaultInfoSettings.CurrencyDecimalPlace)
                        End If
                        item = New ListViewItem(strings)
                        item.Tag = "GrpOpenGrpBal;" & MasterRs.Fields("name").Value & ";"

                        For i = 0 To ReportFilters.Count - 1
                            item.Tag = item.Tag & ReportFilters(i) & ";"
                        Next

                        MastList.Items.Add(item)
                    End If
                End If

                MasterRs.MoveNext()
            End While
            MasterRs.Close()



        Else

            ' This scope takes every group regardless of level, and each group's ledgers are
            ' matched only on its own code.
            sqlstring = " select code, name from master1 where mastertype=1  order by name"
            MasterRs = QueryExecutor.RunSqlQueryReturn(sqlstring, 1)

            ProgressCounter = 1
            While Not MasterRs.EOF
                If ReportState.ReportAbort = True Then
                    MasterRs.Close()
                    Exit Sub
                End If
                PrgressBar.Value = (ProgressCounter / MasterRs.RecordCount) * 100

                ProgressCounter = ProgressCounter + 1
                ' Six slots are cleared here. Only 0 to 2 are written below, so the extra clears
                ' change nothing shown.
                strings(0) = ""
                strings(1) = ""
                strings(2) = ""
                strings(3) = ""
                strings(4) = ""
                strings(5) = ""

                Balance = 0
                DeptMastTrackCode = CompTxt(MasterRs.Fields("name").Value, False)
                DatRs = New ADODB.Recordset

                If ReportFilters(0) = "as on Date" Then

                    balquery = " select v12 "

                    balquery = balquery & " ,(select sum(v3) from tran2  where  tran2.mastercode1=master1.code "
                    balquery = balquery & " and dated < " & FormatDate(CDate(ReportFilters(2)), 0, False) & " "
                    balquery = balquery & "" & DeptString & " group by  mastercode1 ) as bal"
                    ' Only ledgers whose parentgrp equals this group's code are summed. A parent
                    ' group therefore does not include the ledgers of its subgroups, and each
                    ' subgroup is listed as its own row.
                    balquery = balquery & " from master1 where mastertype=2 and parentgrp in (" & MasterRs.Fields("code").Value & ") "
                    If AccountSettings.CreditBalUnderCrGrp = True Then
                        If ReportFilters(5) = "Y" Then
                            balquery = balquery & " "
                        Else
                            balquery = balquery & " and parentgrp not in(117)"

                        End If
                    End If
                    If AccountSettings.DebitBalUnderDrGrp = True Then
                        If ReportFilters(6) = "Y" Then
                            balquery = balquery & " "
                        Else
                            balquery = balquery & " and parentgrp not in(116)"
                        End If

                    End If
                Else
                    ' The cut-off is derived the same way as in the primary-group branch, by
                    ' matching the month name while stepping from the books' start.
                    BalDated = ""
                    FDate = ReportState.Comp_BooksFrom
                    For cntr = 0 To 11
                        If ReportFilters(1) = MonthName(Month(DateAdd(DateInterval.Month, cntr, FDate))) Then
                            BalDated = " dated < " & FormatDate(DateAdd(DateInterval.Month, cntr, FDate), 0, False) & " "
                            Exit For
                        End If
                    Next

                    balquery = " select v12 "

                    balquery = balquery & " ,(select sum(v3) from tran2  where tran2.mastercode1=master1.code and " & BalDated & "  " & DeptString & " group by  mastercode1 ) as bal"
                    balquery = balquery & "  from master1 where mastertype=2 and parentgrp in (" & MasterRs.Fields("code").Value & ") "
                    If AccountSettings.CreditBalUnderCrGrp = True Then
                        If ReportFilters(5) = "Y" Then
                            balquery = balquery & " "
                        Else
                            balquery = balquery & " and parentgrp not in(117)"

                        End If
                    End If
                    If AccountSettings.DebitBalUnderDrGrp = True Then
                        If ReportFilters(6) = "Y" Then
                            balquery = balquery & " "
                        Else
                            balquery = balquery & " and parentgrp not in(116)"
                        End If
                    End If
                End If

                ' The query runs once per group, so the number of database round trips grows with
                ' the number of groups.
                DatRs = QueryExecutor.RunSqlQueryReturn(balquery, 1)

                While Not DatRs.EOF
                    If Not IsDBNull(DatRs.Fields("bal").Value) Then
                        BalAmt = DatRs.Fields("bal").Value
                    Else
                        BalAmt = 0
                    End If

                    Balance = Balance + DatRs.Fields("v12").Value + BalAmt


                    DatRs.MoveNext()
                End While
                DatRs.Close()

                ' The display rules match the primary-group branch: filter 4 set to "Y" keeps zero
                ' rows and a negative net is shown under Debit.
                If ReportFilters(4) = "Y" Then

                    strings(0) = MasterRs.Fields("name").Value

                    If Balance < 0 Then
                        strings(1) = FormatAmount2(Balance * -1, DefaultInfoSettings.CurrencyDecimalPlace)

                        If Len(Trim(Throw_Total_Footer(1))) = 0 Then
                            Throw_Total_Footer(1) = 0
                        End If

                        Throw_Total_Footer(1) = FormatAmount2(CDbl(Throw_Total_Footer(1)) + CDbl(Balance * -1), DefaultInfoSettings.CurrencyDecimalPlace)


                    ElseIf Balance > 0 Then
                        strings(2) = FormatAmount2(Balance, DefaultInfoSettings.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(2))) = 0 Then
                            Throw_Total_Footer(2) = 0
                        End If
                        Throw_Total_Footer(2) = FormatAmount2(CDbl(Throw_Total_Footer(2)) + CDbl(Balance), DefaultInfoSettings.CurrencyDecimalPlace)
                    End If

                    item = New ListViewItem(strings)
                    item.Tag = "GrpOpenGrpBal;" & MasterRs.Fields("name").Value & ";"

                    For i = 0 To ReportFilters.Count - 1
                        item.Tag = item.Tag & ReportFilters(i) & ";"
                    Next

                    MastList.Items.Add(item)

                Else
                    ' A zero net is skipped here, so the footers only sum groups that produced a
                    ' row.
                    If Balance <> 0 Then

                        strings(0) = MasterRs.Fields("name").Value
                        If Balance < 0 Then
                            strings(1) = FormatAmount2(Balance * -1, DefaultInfoSettings.CurrencyDecimalPlace)

                            If Len(Trim(Throw_Total_Footer(1))) = 0 Then
                                Throw_Total_Footer(1) = 0
                            End If

                            Throw_Total_Footer(1) = FormatAmount2(CDbl(Throw_Total_Footer(1)) + CDbl(Balance * -1), DefaultInfoSettings.CurrencyDecimalPlace)


                        ElseIf Balance > 0 Then
                            strings(2) = FormatAmount2(Balance, DefaultInfoSettings.CurrencyDecimalPlace)
                            If Len(Trim(Throw_Total_Footer(2))) = 0 Then
                                Throw_Total_Footer(2) = 0
                            End If
                            Throw_Total_Footer(2) = FormatAmount2(CDbl(Throw_Total_Footer(2)) + CDbl(Balance), DefaultInfoSettings.CurrencyDecimalPlace)
                        End If

                        ' The item is built from the shared array, which holds this group's name
                        ' and one formatted amount.
                        item = New ListViewItem(strings)
                        ' The tag has the same "GrpOpenGrpBal;name;filters...;" layout as the
                        ' primary-group rows, whichever scope produced them.
                        item.Tag = "GrpOpenGrpBal;" & MasterRs.Fields("name").Value & ";"

                        For i = 0 To ReportFilters.Count - 1
                            item.Tag = item.Tag & ReportFilters(i) & ";"
                        Next

                        MastList.Items.Add(item)

                    End If
                End If

                ' MoveNext comes only after the row is added, because the name field is read from
                ' the current record for both the cell and the tag.
                MasterRs.MoveNext()

            End While
            MasterRs.Close()
        End If
        ' Both exits leave ReportAbort True, and the loop checks it on every group, so it has to
        ' be reset to False before the next load or the loop stops at its first group.
        ReportState.tmpentercnt = True
        ReportState.ReportAbort = True
        PrgressBar.Visible = False
        ' DoEvents lets the hidden progress bar and the filled list repaint before control
        ' returns.
        Application.DoEvents()

    End Sub

End Class
