' Builds a per-account bills summary as on one date into MastList. For each account picked by the
' filters it runs five aggregate queries over masteropening, master1 and tran2: bills receivable,
' bills payable, net amount, on-account amount and ledger balance. A row is added only when at
' least one of the five is non-zero, and each shown value is also added into Throw_Total_Footer at
' that column's index. The columns are built before the row loop so the row and footer indexes
' line up, and shoTotaladj runs only after every account has been read. ReportReload and
' AppGlobals.reportAbort are shared with the caller and decide whether a call loads at all and
' whether it stops early.
Imports System.Data.SQLite

Partial Public Class OutStandRepModule

    ''' <summary>
    ''' ReportFilters layout as read here: item 0 is the account scope ("ONE", "ALL", "GROUP",
    ''' "SELECTED" or "CATEGORY"), item 1 is the group name, item 2 is the account or category name,
    ''' item 3 is the as-on date (it must convert with CDate), item 4 is a master1 column expression
    ''' used as the party name and sort key, and item 5 "Y" adds the mobile column.
    ''' </summary>
    Public Sub loadBillsSummary(ByRef LableHading As System.Windows.Forms.Label, ByRef Lable11 As System.Windows.Forms.Label, ByRef PrgressBar As System.Windows.Forms.ProgressBar, ByRef MastList As System.Windows.Forms.ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As System.Windows.Forms.Label, ByRef Lbl_Header3 As System.Windows.Forms.Label, ByRef Lbl_Header4 As System.Windows.Forms.Label, ByRef Lbl_Header5 As System.Windows.Forms.Label, ByRef Lbl_Footer1 As System.Windows.Forms.Label, ByRef Lbl_Footer2 As System.Windows.Forms.Label, ByRef Lbl_Footer3 As System.Windows.Forms.Label, ByRef Lbl_Footer4 As System.Windows.Forms.Label, ByRef SelectedMaster() As String, ByRef RefreshReport As System.Windows.Forms.CheckBox, ByRef ReportReload As Boolean)
        Dim tmpint As Long
        Dim RstObj0101 As ADODB.Recordset
        Dim ListRowStr() As String
        Dim ListRowItem As ListViewItem
        Dim ListRowCnt
        Dim compcond As String
        Dim mastcode As String = Nothing
        Dim sql As String

        Dim sqlstr00 As String


        Dim BillRec As Double
        Dim BillPay As Double
        Dim NetAmount As Double
        Dim onacc As Double
        Dim Ledgerbal As Double

        Dim RstObj00 As ADODB.Recordset
        Dim sqlstr0 As String
        Dim RstObj0 As ADODB.Recordset
        Dim sqlstr1 As String
        Dim RstObj1 As ADODB.Recordset
        Dim sqlstr2 As String
        Dim RstObj2 As ADODB.Recordset

        Dim sqlstr3 As String

        ' With Refresh checked and the report already loaded, the call returns without querying
        ' and leaves the list untouched. The flags are put in the same end state as after a
        ' finished load.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            System.Windows.Forms.Application.DoEvents()
            Exit Sub
        End If


        ' Marks the report as loaded so the next call with Refresh checked takes the early return
        ' above.
        ReportReload = True

        LableHading.Text = "Bills Summary"
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()

        ClearHeaderFooter(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        compcond = ""
        ' compcond is a branch condition that starts with " and ", so it can be appended after any
        ' where clause. It stays empty unless multi-branch is enabled and a branch other than
        ' "ALL" is chosen. "ONE" looks up the branch name with master type 24 and "GROUP" with
        ' type 23.
        If InventorySettings.EnableMultiBranch Then

            If Not AppGlobals.ReportBranchName = "ALL" Then
                If AppGlobals.ReportBranchGroup = "ONE" Then
                    compcond = " and MultiBranch = " + CStr(MasterData.MasterName2Code(AppGlobals.ReportBranchName, 24, 0))
                ElseIf AppGlobals.ReportBranchGroup = "GROUP" Then
                    compcond = " and MultiBranch = " + CStr(MasterData.MasterName2Code(AppGlobals.ReportBranchName, 23, 0))
                End If
            End If


        End If

        ' A mobile flag of "Y" narrows the name column from 360 to 240 so that name plus mobile
        ' still spans 360. The row loop tests the same flag so values line up with the headers.
        If ReportFilters.Item(5) = "Y" Then
            MastList.Columns.Add("AccountName", 240, HorizontalAlignment.Left)
            MastList.Columns.Add("Mobile No.", 120, HorizontalAlignment.Left)
        Else
            MastList.Columns.Add("AccountName", 360, HorizontalAlignment.Left)
        End If

        MastList.Columns.Add("Bill Receivable", 150, HorizontalAlignment.Right)
        MastList.Columns.Add("Bill Payable", 150, HorizontalAlignment.Right)
        MastList.Columns.Add("Net Bill Amount", 150, HorizontalAlignment.Right)
        MastList.Columns.Add("On AccountAmount", 150, HorizontalAlignment.Right)
        MastList.Columns.Add("Ledger Amount", 150, HorizontalAlignment.Right)
        ListSort(MastList)
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        User_Permission("BillsSummary", MastList)
        ' Indexes 0 to 8. A row fills at most seven of them: the name, an optional mobile number
        ' and five amounts.
        ReDim ListRowStr(8)
        ListRowCnt = 0


        'Header:
        ClearHeaderFooter(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        If ReportFilters(0) = "ONE" Then
            Lbl_Header4.Text = CStr("AccountName : " & ReportFilters(2))
        ElseIf ReportFilters(0) = "ALL" Then
            Lbl_Header4.Text = "Account:- All Accounts "
        ElseIf ReportFilters(0) = "GROUP" Then
            Lbl_Header4.Text = CStr("AccountGroup : " & ReportFilters(1))
        ElseIf ReportFilters(0) = "SELECTED" Then
            Lbl_Header4.Text = "Account:- Selected"
        ElseIf ReportFilters(0) = "CATEGORY" Then
            Lbl_Header4.Text = CStr("AccountCategory : " & ReportFilters(2))
        End If
        ' For Nepali-date companies the date is converted with _N. Otherwise it is shown as
        ' dd-MM-yyyy.
        If AppGlobals.Comp_CompanyDateType = eNepaliDate Then
            Lbl_Header5.Text = "Report as on : " & _N(CDate(ReportFilters(3)))
        Else
            Lbl_Header5.Text = "Report as on : " & Format(CDate(ReportFilters(3)), "dd-MM-yyyy")
        End If

        ' mastcode is the text placed after "code" in the account query: either "= n" for one
        ' account or "in (...)" for a set. For GROUP, "-1" is appended directly after the text
        ' GetGroupUnder returns, inside the in list.
        If ReportFilters(0) = "ONE" Then
            mastcode = " = " & MasterData.MasterName2Code(CStr(ReportFilters(2)), 2, 0)
        ElseIf ReportFilters(0) = "GROUP" Then
            mastcode = " in (select m1.code from master1 as m1 where m1.parentgrp in (" & GetGroupUnder(ReportFilters(1), False) & "-1) ) "

        ElseIf ReportFilters(0) = "ALL" Then
            mastcode = " in (select m1.code from master1 as m1 where m1.mastertype=2) "
        ElseIf ReportFilters(0) = "SELECTED" Then
            mastcode = " in (" & AppGlobals.TempSelectedAccount & ") "
        ElseIf ReportFilters(0) = "CATEGORY" Then
            mastcode = " in (select mastercode from mastercategory where catecode=" & CStr(MasterData.MasterName2Code(CStr(ReportFilters(2)), 101, 0)) & ") "
        End If

        MastList.BeginUpdate()
        ' Only master1 rows with b1=-1 are read. Item 4 is both selected as PartyName and used for
        ' ordering, so rows appear sorted by the displayed name, and t18 supplies the mobile
        ' number.
        sql = "select " & ReportFilters(4) & " as PartyName ,name,code,t18 from master1 where b1=-1 and code " & mastcode & " order by " & ReportFilters(4) & " "
        RstObj0101 = New ADODB.Recordset
        RstObj0101 = QueryExecutor.RunSqlQueryReturn(sql, 1)
        ' The progress counter starts at 1 so the last account gives 100. For example, account 5
        ' of 20 gives 25.
        tmpint = 1
        While Not RstObj0101.EOF
            ' Checked once per account. EndUpdate runs before the exit so the list is not left
            ' suspended. This method sets reportAbort to True when it ends and never to False, so
            ' the caller must clear it before each load.
            If AppGlobals.reportAbort = True Then
                MastList.EndUpdate()
                AppGlobals.tmpentercnt = True
                PrgressBar.Visible = False
                System.Windows.Forms.Application.DoEvents()
                Exit Sub
            End If

            PrgressBar.Value = (tmpint / RstObj0101.RecordCount) * 100
            tmpint = tmpint + 1

            ' Reset for every account so that a query returning no row cannot carry the previous
            ' account's figures into this one.
            BillRec = 0
            BillPay = 0
            NetAmount = 0
            onacc = 0
            Ledgerbal = 0

            ' Groups this account's debit bills (new, append or advance rows with debitamt and
            ' amount above zero, dated up to the as-on date, within the branch) by refcode. For
            ' each reference, tmp sums the debits of its bill rows and tmp1 sums the amounts of
            ' its 'Adj. Ref.' rows. These inner sums have no date limit. The outer select totals
            ' both columns across references.
            sqlstr00 = "select sum(tmp) as bilrec,sum(tmp1) as bilrecadj from (select refcode,(select sum(m.debitamt) from masteropening as m where m.refcode=masteropening.refcode and m.mastercode=masteropening.mastercode and m.method in('new ref.','Append Ref.','Advance') ) as tmp, " & _
                " (select sum(m.amount) from masteropening as m where m.refcode=masteropening.refcode and m.mastercode=masteropening.mastercode and m.method='Adj. Ref.' ) as tmp1" & _
                " from masteropening where " & _
                " dated <= " & _D(CDate(ReportFilters(3)), 0, False) & " " & compcond & _
                " and mastercode=" & RstObj0101.Fields("code").Value & " and debitamt>0 and method in('new ref.','Append Ref.','Advance') and amount>0 group by refcode,mastercode)" & _
                " as v"

            RstObj00 = New ADODB.Recordset
            RstObj00 = QueryExecutor.RunSqlQueryReturn(sqlstr00, 1)

            ' The aggregate returns one row, so this loop runs once. For example, debits of 1000
            ' and adjustments of -400 give BillRec = -(1000 - 400) = -600, which is later shown as
            ' 600.
            Do Until RstObj00.EOF
                Dim DrBill, DrBillAdj As Double
                DrBill = 0
                DrBillAdj = 0
                If Not IsDBNull(RstObj00.Fields("bilrec").Value) Then
                    DrBill = CDbl(RstObj00.Fields("bilrec").Value)
                End If
                If Not IsDBNull(RstObj00.Fields("bilrecadj").Value) Then
                    DrBillAdj = CDbl(RstObj00.Fields("bilrecadj").Value)
                End If
                BillRec = DrBill + DrBillAdj
                BillRec = BillRec * -1

                RstObj00.MoveNext()
            Loop

            ' This is the credit-side mirror of the receivable query: rows with creditamount above
            ' zero and amount below zero. tmp1 is negated before summing, so adjustments of 300
            ' against credits of 800 give bilpayadj -300 and BillPay 500.
            sqlstr0 = "select sum(tmp) as bilpay,sum(tmp1*-1) as bilpayadj from (select refcode,(select sum(m.creditamount) from masteropening as m where m.refcode=masteropening.refcode and m.mastercode=masteropening.mastercode and m.method in('new ref.','Append Ref.','Advance') ) as tmp, " & _
                 " (select sum(m.amount) from masteropening as m where m.refcode=masteropening.refcode and m.mastercode=masteropening.mastercode and m.method='Adj. Ref.' ) as tmp1" & _
                 " from masteropening where " & _
                 " dated <= " & _D(CDate(ReportFilters(3)), 0, False) & " " & compcond & _
                 " and mastercode=" & RstObj0101.Fields("code").Value & " and creditamount>0 and method in('new ref.','Append Ref.','Advance') and amount<0 group by refcode,mastercode)" & _
                 " as v"
            RstObj0 = New ADODB.Recordset
            RstObj0 = QueryExecutor.RunSqlQueryReturn(sqlstr0, 1)

            Do Until RstObj0.EOF
                Dim crBill, CrBillAdj As Double
                crBill = 0
                CrBillAdj = 0
                If Not IsDBNull(RstObj0.Fields("bilpay").Value) Then
                    crBill = CDbl(RstObj0.Fields("bilpay").Value)
                End If
                If Not IsDBNull(RstObj0.Fields("bilpayadj").Value) Then
                    CrBillAdj = CDbl(RstObj0.Fields("bilpayadj").Value)
                End If
                BillPay = crBill + CrBillAdj
                RstObj0.MoveNext()
            Loop

            ' Net amount is the signed sum of every masteropening row of the account up to the
            ' as-on date within the branch, whatever its method.
            sqlstr1 = "select sum(amount) as netamt from masteropening where mastercode=" & RstObj0101.Fields("code").Value & " "
            sqlstr1 = sqlstr1 & "   and dated <= " & _D(CDate(ReportFilters(3)), 0, False) & " " & compcond
            RstObj1 = New ADODB.Recordset
            RstObj1 = QueryExecutor.RunSqlQueryReturn(sqlstr1, 1)
            Do Until RstObj1.EOF
                If Not IsDBNull(RstObj1.Fields("netamt").Value) Then
                    NetAmount = CDbl(RstObj1.Fields("netamt").Value)
                Else
                    NetAmount = 0
                End If
                RstObj1.MoveNext()
            Loop


            ' The on-account amount adds four parts with union all: master1.v12, masteropening
            ' amounts with vchtype>0 up to the date, masteropening amounts with vchtype=0 at any
            ' date, and tran2.v3 up to the date. SUM skips any part that is NULL. compcond is
            ' applied only to the masteropening parts.
            sqlstr2 = "select sum(v12) as onacc from ( select v12 from master1 where code=" & RstObj0101.Fields("code").Value & " "
            sqlstr2 = sqlstr2 & " union all select sum(amount) from masteropening where mastercode=" & RstObj0101.Fields("code").Value & " "
            sqlstr2 = sqlstr2 & "  and dated <= " & _D(CDate(ReportFilters(3)), 0, False) & " " & compcond & " "

            sqlstr2 = sqlstr2 & "and vchtype>0 "
            sqlstr2 = sqlstr2 & "  union all select sum(amount) from masteropening where mastercode=" & RstObj0101.Fields("code").Value & "  and vchtype=0 " & compcond
            sqlstr2 = sqlstr2 & " union all select sum(v3) from tran2 where mastercode1=" & RstObj0101.Fields("code").Value & ""


            sqlstr2 = sqlstr2 & "  and dated <= " & _D(CDate(ReportFilters(3)), 0, False) & " "

            sqlstr2 = sqlstr2 & ") as v"

            RstObj2 = New ADODB.Recordset
            RstObj2 = QueryExecutor.RunSqlQueryReturn(sqlstr2, 1)
            Do Until RstObj2.EOF
                If Not IsDBNull(RstObj2.Fields("onacc").Value) Then
                    onacc = CDbl(RstObj2.Fields("onacc").Value)
                Else
                    onacc = 0
                End If
                RstObj2.MoveNext()
            Loop


            ' The ledger balance is master1.v12 plus tran2.v3 up to the as-on date, with no branch
            ' condition.
            sqlstr3 = "select sum(v12) as ledgerbal from ( select v12 from master1 where code=" & RstObj0101.Fields("code").Value & "  "
            sqlstr3 = sqlstr3 & " union all select sum(v3) from tran2 where mastercode1=" & RstObj0101.Fields("code").Value & " "

            sqlstr3 = sqlstr3 & " and dated <= " & _D(CDate(ReportFilters(3)), 0, False) & " "

            sqlstr3 = sqlstr3 & ") as v"
            RstObj2 = New ADODB.Recordset
            RstObj2 = QueryExecutor.RunSqlQueryReturn(sqlstr3, 1)
            Do Until RstObj2.EOF
                If Not IsDBNull(RstObj2.Fields("ledgerbal").Value) Then
                    Ledgerbal = CDbl(RstObj2.Fields("ledgerbal").Value)
                Else
                    Ledgerbal = 0
                End If
                RstObj2.MoveNext()
            Loop

            ' ListRowStr is reused for every account, so all nine slots are blanked to keep the
            ' previous row's values out of the new item.
            ListRowStr(0) = "" : ListRowStr(1) = "" : ListRowStr(2) = "" : ListRowStr(3) = "" : ListRowStr(4) = "" : ListRowStr(5) = "" : ListRowStr(6) = "" : ListRowStr(7) = "" : ListRowStr(8) = ""
            ' Column 0 holds the name, so the amounts start at index 1, or at index 2 when the
            ' mobile column is shown.
            ListRowCnt = 1
            ' An account whose five figures are all zero gets no row and adds nothing to the
            ' footer.
            If BillRec = 0 And BillPay = 0 And NetAmount = 0 And onacc = 0 And Ledgerbal = 0 Then
            Else
                ListRowStr(0) = CStr(RstObj0101.Fields("partyname").Value)

                If ReportFilters.Item(5) = "Y" Then
                    ListRowStr(ListRowCnt) = CStr(RstObj0101.Fields("t18").Value)
                    ListRowCnt = ListRowCnt + 1
                End If

                ' Both branches show and total the absolute value of BillRec. For example, -600
                ' and 600 both appear as 600 and both add 600 to the footer.
                If BillRec < 0 Then
                    ListRowStr(ListRowCnt) = mygridcolnumberformat(BillRec * -1, DefaultInfoSettings.CurrencyDecimalPlace)
                    ' An empty footer slot is set to 0 first so CDbl has a number to add to.
                    If Len(Trim(Throw_Total_Footer(ListRowCnt))) = 0 Then
                        Throw_Total_Footer(ListRowCnt) = 0
                    End If
                    Throw_Total_Footer(ListRowCnt) = mygridcolnumberformat(CDbl(Throw_Total_Footer(ListRowCnt)) + CDbl(BillRec * -1), DefaultInfoSettings.CurrencyDecimalPlace)
                Else

                    ListRowStr(ListRowCnt) = mygridcolnumberformat(BillRec, DefaultInfoSettings.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(ListRowCnt))) = 0 Then
                        Throw_Total_Footer(ListRowCnt) = 0
                    End If
                    Throw_Total_Footer(ListRowCnt) = mygridcolnumberformat(CDbl(Throw_Total_Footer(ListRowCnt)) + CDbl(BillRec), DefaultInfoSettings.CurrencyDecimalPlace)

                End If

                ListRowCnt = ListRowCnt + 1
                If BillPay < 0 Then
                    ListRowStr(ListRowCnt) = mygridcolnumberformat(BillPay * -1, DefaultInfoSettings.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(ListRowCnt))) = 0 Then
                        Throw_Total_Footer(ListRowCnt) = 0
                    End If
                    Throw_Total_Footer(ListRowCnt) = mygridcolnumberformat(CDbl(Throw_Total_Footer(ListRowCnt)) + CDbl(BillPay * -1), DefaultInfoSettings.CurrencyDecimalPlace)
                Else

                    ListRowStr(ListRowCnt) = mygridcolnumberformat(BillPay, DefaultInfoSettings.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(ListRowCnt))) = 0 Then
                        Throw_Total_Footer(ListRowCnt) = 0
                    End If
                    Throw_Total_Footer(ListRowCnt) = mygridcolnumberformat(CDbl(Throw_Total_Footer(ListRowCnt)) + CDbl(BillPay), DefaultInfoSettings.CurrencyDecimalPlace)

                End If

                ListRowCnt = ListRowCnt + 1

                ' The net amount is shown and totalled with its sign flipped. The cell is
                ' formatted by mygridcolnumber with Lable11, while the footer uses
                ' mygridcolnumberformat.
                ListRowStr(ListRowCnt) = mygridcolnumber(NetAmount * -1, Lable11)
                If Len(Trim(Throw_Total_Footer(ListRowCnt))) = 0 Then
                    Throw_Total_Footer(ListRowCnt) = 0
                End If
                Throw_Total_Footer(ListRowCnt) = mygridcolnumberformat(CDbl(Throw_Total_Footer(ListRowCnt)) + CDbl(NetAmount * -1), DefaultInfoSettings.CurrencyDecimalPlace)


                ListRowCnt = ListRowCnt + 1

                ' The on-account amount and the ledger balance are shown and totalled with their
                ' signs unchanged.
                ListRowStr(ListRowCnt) = mygridcolnumber(onacc, Lable11)
                If Len(Trim(Throw_Total_Footer(ListRowCnt))) = 0 Then
                    Throw_Total_Footer(ListRowCnt) = 0
                End If
                Throw_Total_Footer(ListRowCnt) = mygridcolnumberformat(CDbl(Throw_Total_Footer(ListRowCnt)) + CDbl(onacc), DefaultInfoSettings.CurrencyDecimalPlace)


                ListRowCnt = ListRowCnt + 1

                ListRowStr(ListRowCnt) = mygridcolnumber(Ledgerbal, Lable11)
                If Len(Trim(Throw_Total_Footer(ListRowCnt))) = 0 Then
                    Throw_Total_Footer(ListRowCnt) = 0
                End If
                Throw_Total_Footer(ListRowCnt) = mygridcolnumberformat(CDbl(Throw_Total_Footer(ListRowCnt)) + CDbl(Ledgerbal), DefaultInfoSettings.CurrencyDecimalPlace)

                ListRowCnt = ListRowCnt + 1

                showgridColor(MastList, ListRowStr, 0, 1, 1, 1, 0)

                ListRowItem = New ListViewItem(ListRowStr)
                ' The tag holds the account name, the as-on date and item 4, each followed by a
                ' semicolon.
                ListRowItem.Tag = RstObj0101.Fields("name").Value & ";" & ReportFilters(3) & ";" & ReportFilters(4) & ";"
                MastList.Items.Add(ListRowItem)


            End If

            RstObj0101.MoveNext()

        End While

        ' shoTotaladj returns the footer array, and that array replaces the caller's array because
        ' the parameter is ByRef.
        Throw_Total_Footer = shoTotaladj(MastList, Throw_Total_Footer)
        MastList.EndUpdate()


        ' This is the same end state as the early return. With reportAbort True, any load loop
        ' that checks it stops at its next check.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        System.Windows.Forms.Application.DoEvents()
    End Sub

End Class
