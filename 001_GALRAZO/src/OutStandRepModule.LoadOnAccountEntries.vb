' Builds the on-account report into MastList. Each selected account gets one row with its net
' balance over the date range, split into two amount columns. That row is followed by any Adj.
' Ref. entries of the account whose refcode has no entry of another method. ReportFilters drives
' the selection: index 0 is the mode, 1 and 2 are the group or name, 3 and 4 are the dates, and 5
' is a column expression. The report branch settings narrow the masteropening queries.
' Throw_Total_Footer gathers running totals and is finally replaced by CalculateReportSum over the
' list.
Partial Public Class OutStandRepModule

    Public Sub LoadOnAccountEntries(ByRef LableHading As System.Windows.Forms.Label, ByRef PrgressBar As System.Windows.Forms.ProgressBar, ByRef MastList As System.Windows.Forms.ListView, ByRef ReportFilters As System.Collections.ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As System.Windows.Forms.Label, ByRef Lbl_Header3 As System.Windows.Forms.Label, ByRef Lbl_Header4 As System.Windows.Forms.Label, ByRef Lbl_Header5 As System.Windows.Forms.Label, ByRef Lbl_Footer1 As System.Windows.Forms.Label, ByRef Lbl_Footer2 As System.Windows.Forms.Label, ByRef Lbl_Footer3 As System.Windows.Forms.Label, ByRef Lbl_Footer4 As System.Windows.Forms.Label, ByRef SelectedMaster() As String, ByRef RefreshReport As System.Windows.Forms.CheckBox, ByRef ReportReload As Boolean)
        Dim hppp As Long

        ' When the box is checked and a report was already loaded, nothing is rebuilt; the flags
        ' and progress bar are put into the same end state as a finished load.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else
            ' Setting this sends the next call with RefreshReport checked down the reset path
            ' instead of reloading.
            ReportReload = True
            Dim item1 As System.Windows.Forms.ListViewItem
            Dim items2() As String
            Dim strSQL As String
            Dim SubWhere As String
            LableHading.Text = "On AccountEntries"
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()
            fillReportHeadings(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            Dim branchcode As String = ""
            ' branchcode is appended only to the masteropening queries, never to the tran2 part.
            ' ONE looks the name up with type 24 and GROUP with type 23. "ALL", any other group
            ' value or a disabled multi-branch setting leaves it empty.
            If InventorySettings.EnableMultiBranch Then
                If Not AppGlobals.ReportBranchName = "ALL" Then
                    If AppGlobals.ReportBranchGroup = "ONE" Then
                        branchcode = " and MultiBranch = " & XMasters.MasterName2Code(AppGlobals.ReportBranchName, 24, 0)
                    ElseIf AppGlobals.ReportBranchGroup = "GROUP" Then
                        branchcode = " and MultiBranch = " & XMasters.MasterName2Code(AppGlobals.ReportBranchName, 23, 0)
                    End If
                End If
            End If
            MastList.Columns.Add("Account", 510)

            MastList.Columns.Add("Amt. Receivable", 300, HorizontalAlignment.Right)
            MastList.Columns.Add("Amt. Payable", 300, HorizontalAlignment.Right)

            Header1_Clicked(MastList)
            ' Three slots hold the account name and the two amounts, one per column added above.
            ReDim items2(2)
            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True
            LoadListViewColWidth("OnAccountEntries", MastList)
            ' Painting is suspended until EndUpdate, which both the abort exit and the normal end
            ' call.
            MastList.BeginUpdate()
            ' ReportFilters(0) limits the account codes to one code, the children of a group,
            ' every master of type 2, the codes in AppGlobals.TempSelectedAccount, or the members
            ' of a category.
            If ReportFilters(0) = "ONE" Then
                SubWhere = " = " & XMasters.MasterName2Code(ReportFilters(2), 2, 0)
            ElseIf ReportFilters(0) = "GROUP" Then
                SubWhere = " in (select m.code from master1 as m where m.parentgrp in (" & GetGroupCodes(ReportFilters(1), False) & " -1)) "
            ElseIf ReportFilters(0) = "ALL" Then
                SubWhere = " in (select m.code from master1 as m where m.mastertype=2) "
            ElseIf ReportFilters(0) = "SELECTED" Then
                SubWhere = " in (" & AppGlobals.TempSelectedAccount & ") "
            ElseIf ReportFilters(0) = "CATEGORY" Then
                SubWhere = " in (select mastercode from mastercategory where catecode=" & XMasters.MasterName2Code(ReportFilters(2), 101, 0) & ") "
            End If
            fillReportHeadings(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            Dim AmtPaid As Double
            Dim AmtRcvd As Double
            ' ReportFilters(3) and (4) are the inclusive range used by every dated query below.
            If AppGlobals.Comp_CompanyDateType = constANDATE Then
                Lbl_Header3.Text = "From : " & getReportDToC(CDate(ReportFilters(3))) & " To : " & getReportDToC(CDate(ReportFilters(4)))
            Else
                Lbl_Header3.Text = "From : " & Format(CDate(ReportFilters(3)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(4)), "dd-MM-yyyy")
            End If
            ' CATEGORY sets no text here, so Lbl_Header2 keeps what fillReportHeadings gave it.
            If ReportFilters(0) = "ONE" Then
                Lbl_Header2.Text = "AccountName : " & ReportFilters(2)
            ElseIf ReportFilters(0) = "GROUP" Then
                Lbl_Header2.Text = "AccountGroup : " & ReportFilters(1)
            ElseIf ReportFilters(0) = "ALL" Then
                Lbl_Header2.Text = "AccountName : All Accounts "
            ElseIf ReportFilters(0) = "SELECTED" Then
                Lbl_Header2.Text = "AccountName : Selected"
            End If
            ' ReportFilters(5) is inserted as a column expression. Only master1 rows with b1 = -1
            ' are read, in name order.
            strSQL = " select " & ReportFilters(5) & " as PartyName ,name,code,v12 from master1 where b1=-1 and code " & SubWhere & " order by name "
            Dim rst As New ADODB.Recordset
            rst = QueryExecutor.RunSqlQueryReturn(strSQL, 1)
            hppp = 1
            Dim rst_id As New ADODB.Recordset
            Dim payablebal, recvablebal As Double
            While Not rst.EOF
                payablebal = 0
                recvablebal = 0
                ' This is checked once per account, and leaving here keeps the rows already added.
                If AppGlobals.reportAbort = True Then
                    MastList.EndUpdate()
                    PrgressBar.Visible = False
                    Exit Sub
                End If
                ' hppp starts at 1, so with 4 accounts the bar reads 25, 50, 75 and 100.
                PrgressBar.Value = (hppp / rst.RecordCount) * 100
                hppp = hppp + 1
                ' The balance is a SUM over four parts joined with UNION ALL: master1.v12, undated
                ' openings (vchcode 0), dated masteropening entries in range, and tran2.V8 in
                ' range. SUM skips nulls, so an empty part adds nothing. For example, v12 500,
                ' openings -200 and dated entries -800 give -500.
                strSQL = "select sum(v12) as amt from ("
                strSQL = strSQL & " select v12 from master1 where code=" & rst.Fields("code").Value & ""

                strSQL = strSQL & " union all"
                strSQL = strSQL & " select sum(amount) from masteropening where mastercode=" & rst.Fields("code").Value & "  and vchcode=0 " & branchcode
                strSQL = strSQL & " union all"
                strSQL = strSQL & " select sum(amount) from masteropening where mastercode=" & rst.Fields("code").Value & "    " & "  and dated >= " & GetSQLDateMMDDYYYY(CDate(ReportFilters(3)), 0, False) & " and dated <= " & GetSQLDateMMDDYYYY(CDate(ReportFilters(4)), 0, False) & " " & branchcode
                strSQL = strSQL & " and vchcode<>0 "
                strSQL = strSQL & " union all"
                strSQL = strSQL & " select sum(V8) from tran2 where mastercode1=" & rst.Fields("code").Value & "  " & "  and dated >= " & GetSQLDateMMDDYYYY(CDate(ReportFilters(3)), 0, False) & " and dated <= " & GetSQLDateMMDDYYYY(CDate(ReportFilters(4)), 0, False) & " "

                strSQL = strSQL & " ) as v "
                rst_id = QueryExecutor.RunSqlQueryReturn(strSQL, 1)
                ' The aggregate yields one row. A negative sum goes to payablebal, and zero or
                ' positive goes to recvablebal, so at most one of them is nonzero. A null sum
                ' leaves both at zero.
                While Not rst_id.EOF
                    payablebal = 0
                    recvablebal = 0

                    If Not IsDBNull(rst_id.Fields("amt").Value) Then
                        If rst_id.Fields("amt").Value < 0 Then
                            payablebal = CDbl(rst_id.Fields("amt").Value)
                        Else
                            recvablebal = CDbl(rst_id.Fields("amt").Value)
                        End If
                    End If

                    rst_id.MoveNext()
                End While

                items2(0) = ""
                items2(1) = ""
                items2(2) = ""

                ' Both are made positive, so the -500 above becomes a payable of 500.
                If payablebal < 0 Then
                    payablebal = payablebal * (-1)
                End If
                If recvablebal < 0 Then
                    recvablebal = recvablebal * (-1)
                End If
                ' The test uses values rounded to CurrencyDecimalPlace, so with 2 places a balance
                ' of 0.004 adds no row.
                If CDbl(FormatNumbers(recvablebal, myCompany.CurrencyDecimalPlace)) = 0 And CDbl(FormatNumbers(payablebal, myCompany.CurrencyDecimalPlace)) = 0 Then
                Else
                    items2(0) = rst.Fields("name").Value
                    items2(1) = FormatNumbers(payablebal, myCompany.CurrencyDecimalPlace)
                    ' A blank footer entry counts as zero before the amount is added, and the
                    ' total is reformatted after every addition.
                    If Len(Trim(Throw_Total_Footer(1))) = 0 Then
                        Throw_Total_Footer(1) = 0
                    End If
                    Throw_Total_Footer(1) = FormatNumbers(CDbl(Throw_Total_Footer(1)) + payablebal, myCompany.CurrencyDecimalPlace)
                    items2(2) = FormatNumbers(recvablebal, myCompany.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(2))) = 0 Then
                        Throw_Total_Footer(2) = 0
                    End If
                    Throw_Total_Footer(2) = FormatNumbers(CDbl(Throw_Total_Footer(2)) + recvablebal, myCompany.CurrencyDecimalPlace)
                    DisplayBRS(MastList, items2, 0, 1, 1, 1, rst.Fields("code").Value)

                    item1 = New System.Windows.Forms.ListViewItem(items2)
                    ' The tag carries the account name and the two range dates, separated by
                    ' semicolons and ending with an empty field.
                    item1.Tag = "OnEnterOnAccountEntries;" & rst.Fields("name").Value & ";" & ReportFilters(3) & ";" & ReportFilters(4) & ";"
                    MastList.Items.Add(item1)

                End If
                ' This reads in-range Adj. Ref. entries whose refcode has no entry of another
                ' method for this account. scode is the series of the matching tran1 voucher.
                strSQL = " select vchcode,vchtype,(select seriescode from tran1 where vchcode=MasterOpening.vchcode) as scode,"
                strSQL = strSQL & " refno,refcode,amount from MasterOpening  where method='Adj. Ref.' "
                strSQL = strSQL & " and refcode not in (select m1.refcode from MasterOpening as m1 where m1.Method <>'Adj. Ref.' and mastercode=" & rst.Fields("code").Value & " )"
                strSQL = strSQL & " and mastercode=" & rst.Fields("code").Value & " and amount<>0 "
                strSQL = strSQL & "  and dated >= " & GetSQLDateMMDDYYYY(CDate(ReportFilters(3)), 0, False) & " and dated <= " & GetSQLDateMMDDYYYY(CDate(ReportFilters(4)), 0, False) & " " & branchcode
                rst_id = QueryExecutor.RunSqlQueryReturn(strSQL, 1)
                ' Only the first record's amount decides whether the group is shown. If it rounds
                ' to zero, none of the references are listed.
                If rst_id.RecordCount > 0 Then

                    items2(0) = ""
                    items2(1) = ""
                    items2(2) = ""
                    If CDbl(FormatNumbers(rst_id.Fields("amount").Value, myCompany.CurrencyDecimalPlace)) = 0 Then

                    Else
                        items2(0) = rst.Fields("name").Value
                        items2(1) = ""
                        items2(2) = ""

                        ' A green heading row with the account name and no tag comes before its
                        ' references.
                        item1 = New System.Windows.Forms.ListViewItem(items2)
                        item1.ForeColor = Color.Green
                        MastList.Items.Add(item1)

                        While Not rst_id.EOF
                            items2(0) = ""
                            items2(1) = ""
                            items2(2) = ""

                            items2(0) = rst_id.Fields("refno").Value
                            ' A positive amount fills items2(1), and a negative one is negated
                            ' into items2(2), so -250 shows 250 in the third column.
                            If rst_id.Fields("amount").Value > 0 Then

                                items2(1) = FormatNumbers(rst_id.Fields("amount").Value, myCompany.CurrencyDecimalPlace)
                            Else
                                items2(2) = FormatNumbers(rst_id.Fields("amount").Value * -1, myCompany.CurrencyDecimalPlace)
                            End If

                            DisplayBRS(MastList, items2, CLng(rst_id.Fields("vchcode").Value), 1, 1, 1, 0)

                            item1 = New System.Windows.Forms.ListViewItem(items2)
                            item1.ForeColor = Color.Chocolate
                            ' Opening entries (vchtype 0) are tagged with the account code and
                            ' zeros. Others carry the voucher code, type and series.
                            If rst_id.Fields("vchtype").Value = 0 Then
                                item1.Tag = rst.Fields("code").Value & ";0;0;"
                            Else
                                item1.Tag = rst_id.Fields("vchcode").Value & ";" & rst_id.Fields("vchtype").Value & ";" & rst_id.Fields("scode").Value & ";"
                            End If
                            MastList.Items.Add(item1)
                            rst_id.MoveNext()
                        End While
                    End If
                End If
                rst.MoveNext()
            End While


            ' The running totals built above are replaced by whatever CalculateReportSum returns
            ' for the finished list.
            Throw_Total_Footer = CalculateReportSum(MastList, Throw_Total_Footer)
            MastList.EndUpdate()
            ' This ends in the same state as the reload path. DoEvents lets the hidden bar and the
            ' new rows repaint.
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        End If
    End Sub


End Class
