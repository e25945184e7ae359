' Builds a cost-centre trial balance in a ListView as of a chosen date. For each cost centre the
' filters select, it reads the opening balances per account and adds the cost-centre transactions
' summed up to that date. It then writes lines with the amount in a debit or a credit column,
' while Throw_Total_Footer collects the column totals. Headers, columns and each line's drill-down
' Tag are built from ReportFilters. ReportReload and the ReportOptions flags carry state between
' calls, and ReportOptions.reportAbort can stop the loops part-way.
Option Strict Off
Option Explicit On

Imports ADODB
Imports VB = Microsoft.VisualBasic
Imports System.Data.SqlClient
Imports Microsoft.VisualBasic.DateAndTime
Imports System.Collections
Partial Public Class AccRepModule
    ''' <summary>
    ''' ReportFilters is read by index: 0 is the cost-centre scope, 1 and 2 the group and
    ''' cost-centre names, 3 the account scope, 4 and 5 the account group and account name, 6 the
    ''' as-on date, and 7 a flag whose value "N" skips zero balances and changes how lines are
    ''' labelled. Throw_Total_Footer entries 1 and 2 hold the running debit and credit totals as
    ''' formatted strings.
    ''' </summary>
    Public Sub loadcostcentretrialalpha(ByRef LableHading As Windows.Forms.Label, ByVal PrgressBar As System.Windows.Forms.ProgressBar, ByRef MastList As System.Windows.Forms.ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As System.Windows.Forms.Label, ByRef Lbl_Header3 As System.Windows.Forms.Label, ByRef Lbl_Header4 As System.Windows.Forms.Label, ByRef Lbl_Header5 As System.Windows.Forms.Label, ByRef Lbl_Footer1 As System.Windows.Forms.Label, ByRef Lbl_Footer2 As System.Windows.Forms.Label, ByRef Lbl_Footer3 As System.Windows.Forms.Label, ByRef Lbl_Footer4 As System.Windows.Forms.Label, ByRef SelectedMaster() As String, ByRef RefreshReport As System.Windows.Forms.CheckBox, ByRef ReportReload As Boolean)
        ' Only entries 0 to 2 are used, for name, debit and credit. The same array is reused for
        ' every line, so each branch blanks those entries before filling them.
        Dim RepDetail(10) As String
        Dim Lvi As System.Windows.Forms.ListViewItem
        '** cost centre trial balance alphabetically
        If RefreshReport.Checked = True And ReportReload = True Then
            ReportOptions.tmpentercnt = True
            ReportOptions.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            Exit Sub
        End If
        ' ReportReload is ByRef, so the caller keeps this True and the next refreshed call takes
        ' the early return above.
        ReportReload = True
        LableHading.Text = "Cost Center Wise Trial - Alphabetically"
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()

        Call remheadings(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        ' The three columns line up with RepDetail entries 0, 1 and 2. A negative balance is shown
        ' as a positive number under "Debit Bal." and a positive balance under "Credit Bal.".
        MastList.Columns.Add("Account", 550, HorizontalAlignment.Left)

        MastList.Columns.Add("Debit Bal.", 150, HorizontalAlignment.Right)
        MastList.Columns.Add("Credit Bal.", 150, HorizontalAlignment.Right)
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True

        Call reportregularmast("costcentretrialalpha", MastList)
        ' Both branches below overwrite this text, so the raw filter value is never what is
        ' finally shown.
        Lbl_Header4.Text = "As On : " & ReportFilters.Item(6)
        ' When the company date type equals DateFormatTag the date goes through cvror; otherwise
        ' it is written day-month-year with two-digit day and month, joined by hyphens.
        If ReportOptions.Comp_CompanyDateType = DateFormatTag Then
            Lbl_Header4.Text = "As On : " & cvror(CDate(ReportFilters.Item(6)))
        Else
            Lbl_Header4.Text = "As On : " & VB.Format(CDate(ReportFilters.Item(6)), "dd-MM-yyyy")
        End If

        ' Any value other than the first two literals gets the group heading, even though the SQL
        ' below only narrows the cost centres for "One Cost Centre" and "Group of Cost Centres".
        If ReportFilters.Item(0) = "ALL Cost Centres" Then
            Lbl_Header5.Text = "All Cost Centres"
        ElseIf ReportFilters.Item(0) = "One Cost Centre" Then
            Lbl_Header5.Text = "Cost Centre Name : " & ReportFilters.Item(2)
        Else
            Lbl_Header5.Text = "Cost Centre Group : " & ReportFilters.Item(1)
        End If


        Dim MasterSQL As String
        Dim MastRecordset As New ADODB.Recordset
        ' Starts from every master1 row with mastertype 4. The scope filter then narrows it to one
        ' code, or to the children of a group looked up with type 3.
        MasterSQL = "select code from master1 as m where m.mastertype=" & 4
        If ReportFilters.Item(0) = "One Cost Centre" Then
            MasterSQL = MasterSQL & " and m.code=" & MasterData.MasterName2Code(ReportFilters.Item(2), 4, 0) & ""
        ElseIf ReportFilters.Item(0) = "Group of Cost Centres" Then
            MasterSQL = MasterSQL & " and m.code in(select code from master1 as m1 where m1.parentgrp=" & MasterData.MasterName2Code(ReportFilters.Item(1), 3, 0) & ")"
        End If
        MastRecordset = QueryExecutor.RunSqlQueryReturn(MasterSQL, 1)
        ' Each row is one cost-centre code. Everything up to MoveNext builds that cost centre's
        ' lines and adds to the shared footer totals.
        While Not MastRecordset.EOF
            Dim TranSql As String
            Dim TranRec As New ADODB.Recordset
            Dim TempSql As String
            Dim TempRec As New ADODB.Recordset
            Dim SubAmt As Double
            Dim OpnSubAmt As Double
            Dim Subchk As Double
            Dim AmtWithOpeningBal As Double
            Dim SubAmtTotal As Double
            Dim OpeningBal As Object
            ' OpeningBal is reset for each cost centre. In the branch without opening rows it is
            ' never reassigned, so it stays 0 there.
            OpeningBal = 0
            Dim TranSql1 As String

            ' One row per account, cost centre and drcr, so an account with both debit and credit
            ' opening entries yields two rows and two report lines. Rows with a blank account code
            ' are left out. In a cost centre with opening rows, an account with transactions up to
            ' the date but no opening row joins with a zero opening.
            TranSql1 = "select mastercode2 as code,mastercode,(select name from master1 as m where m.code=costcenterdetails.mastercode2) as nm,(select name from master1 as m where m.code=costcenterdetails.mastercode) as Inm,sum(amount) as opnbal,drcr from (select mastercode,mastercode2,amount,drcr from costcenterdetails union all select distinct t.mastercode2,t.mastercode1,0,0 from trancostcenter as t where t.mastercode2=" & MastRecordset.Fields("code").Value & " and t.dated <= " & FormatDateLiteral(CDate(ReportFilters(6)), 0, False) & " and not exists (select 1 from costcenterdetails as c where c.mastercode=t.mastercode2 and c.mastercode2=t.mastercode1) and exists (select 1 from costcenterdetails as c2 where c2.mastercode=t.mastercode2 and len(c2.mastercode2)<>0)) as costcenterdetails where mastercode=" & MastRecordset.Fields("code").Value & " and len(mastercode2)<>0  "
            ' The account scope from filter 3 restricts mastercode2. "ONE" matches the name or
            ' alias from filter 5, with single quotes doubled so the literal stays intact. "GROUP"
            ' matches parent groups, and "SELECTED" uses the list in
            ' ReportOptions.TempSelectedAccount.
            If ReportFilters.Item(3) = "ONE" Then
                TranSql1 = TranSql1 & " and  mastercode2 in (select code from master1 where mastertype=2 and  (name='" & VB.Replace(ReportFilters.Item(5) & "", "'", "''") & "' or alias='" & VB.Replace(ReportFilters.Item(5) & "", "'", "''") & "')) "
            ElseIf ReportFilters.Item(3) = "GROUP" Then
                ' A -1 is appended as the last member of the IN list after whatever cl returns for
                ' the group filter.
                TranSql1 = TranSql1 & " and  mastercode2 in (select code from master1 where mastertype=2 and parentgrp in (" & cl(ReportFilters.Item(4), False) & " -1 ) ) "
            ElseIf ReportFilters.Item(3) = "SELECTED" Then
                TranSql1 = TranSql1 & " and  mastercode2 in (" & ReportOptions.TempSelectedAccount & ") "
            End If

            ' Grouping by drcr keeps debit and credit openings on separate rows. The ordering
            ' walks cost centre first, then account.
            TranSql1 = TranSql1 & " group by mastercode2,mastercode,drcr order by mastercode,mastercode2"

            TranRec = QueryExecutor.RunSqlQueryReturn(TranSql1, 1)
            ' With opening rows, lines follow those rows one by one. Without any, the else branch
            ' sums the cost centre's transactions into a single total.
            If TranRec.RecordCount > 0 Then

                While Not TranRec.EOF

                    If (IsDBNull(TranRec.Fields("opnbal").Value)) = True Then
                        OpeningBal = 0
                    Else

                        ' Rows with drcr 1 are negated, so they end up in the Debit column. Any
                        ' other drcr, including null, keeps the sign. For example, an opening of
                        ' 500 with drcr 1 becomes -500.
                        If Not IsDBNull(TranRec.Fields("drcr").Value) AndAlso TranRec.Fields("drcr").Value = 1 Then
                            OpeningBal = TranRec.Fields("opnbal").Value * -1
                        Else
                            OpeningBal = TranRec.Fields("opnbal").Value
                        End If

                    End If
                    ' These totals are reset for every opening row, so one account's amounts never
                    ' spill into the next line.
                    AmtWithOpeningBal = 0
                    SubAmt = 0
                    Subchk = 0
                    SubAmtTotal = 0

                    ' Filtering on one cost centre and one account and grouping by both gives at
                    ' most one row: that pair's summed value1 up to the as-on date.
                    TempSql = "SELECT mastercode1,mastercode2,sum(value1) as amount from trancostcenter"
                    TempSql = TempSql & " where mastercode2=" & MastRecordset.Fields("code").Value & ""
                    TempSql = TempSql & " and mastercode1=" & TranRec.Fields("code").Value & ""
                    TempSql = TempSql & "  and dated <= " & FormatDateLiteral(CDate(ReportFilters(6)), 0, False) & ""
                    TempSql = TempSql & " group by mastercode1,mastercode2"

                    TempRec = QueryExecutor.RunSqlQueryReturn(TempSql, 1)
                    ' ProgressCounter is shared state reset per query. With the single row
                    ' expected here, the bar jumps straight to 100.
                    ProgressCounter = 1
                    ' Both branches sum the same way. They differ in that "N" drops zero balances
                    ' and labels the line with the account name, while the other branch keeps zero
                    ' lines and labels them with the cost-centre name.
                    If ReportFilters(7) = "N" Then

                        While Not TempRec.EOF
                            ' An abort leaves the method at once. Lines already added stay in the
                            ' list, and the closing flag and progress-bar steps are skipped.
                            If ReportOptions.reportAbort = True Then Exit Sub
                            PrgressBar.Value = (ProgressCounter / TempRec.RecordCount) * 100
                            ProgressCounter = ProgressCounter + 1
                            AmtWithOpeningBal = OpeningBal
                            If Subchk = 0 Then
                                ' The first row adds the opening to the rounded transaction sum.
                                ' With an opening of -500 and transactions of 200, SubAmt becomes
                                ' -300, which later shows as 300.00 under Debit Bal.
                                SubAmt = AmtWithOpeningBal + FormatAmount((TempRec.Fields("amount").Value), DefaultInfoSettings.CurrencyDecimalPlace)
                                Subchk = 1
                            Else
                                SubAmtTotal = SubAmt + FormatAmount((TempRec.Fields("amount").Value), DefaultInfoSettings.CurrencyDecimalPlace)
                                SubAmt = SubAmtTotal
                            End If
                            TempRec.MoveNext()
                        End While

                        RepDetail(0) = ""
                        RepDetail(1) = ""
                        RepDetail(2) = ""
                        ' If the account had no transactions up to the date, the loop never ran
                        ' and AmtWithOpeningBal is still 0. The line then shows just the rounded
                        ' opening balance.
                        If Subchk = 0 Then
                            SubAmt = AmtWithOpeningBal + FormatAmount((OpeningBal), DefaultInfoSettings.CurrencyDecimalPlace)
                        End If

                        ' Positive totals get a credit line and negative totals a debit line. A
                        ' total of exactly zero falls through both tests and adds no line.
                        If SubAmt > 0 Then
                            RepDetail(0) = TranRec.Fields("nm").Value
                            If SubAmt < 0 Then
                                RepDetail(1) = FormatAmount(SubAmt * -1, 2)
                                ' Footer entries are strings added to numbers. A blank entry
                                ' cannot convert to Double, so it is seeded with 0 before the
                                ' first addition, and each sum is stored back rounded to two
                                ' places.
                                If VB.Len(VB.Trim(Throw_Total_Footer(1))) = 0 Then Throw_Total_Footer(1) = 0
                                Throw_Total_Footer(1) = FormatAmount((Throw_Total_Footer(1) + CDbl(SubAmt * -1)), 2)
                            Else
                                RepDetail(1) = ""
                                If VB.Len(VB.Trim(Throw_Total_Footer(1))) = 0 Then Throw_Total_Footer(1) = 0
                                Throw_Total_Footer(1) = FormatAmount((Throw_Total_Footer(1) + 0), 2)
                            End If
                            If SubAmt > 0 Then
                                RepDetail(2) = FormatAmount(SubAmt, 2)
                                If VB.Len(VB.Trim(Throw_Total_Footer(2))) = 0 Then Throw_Total_Footer(2) = 0
                                Throw_Total_Footer(2) = FormatAmount((Throw_Total_Footer(2) + CDbl(SubAmt)), 2)

                            Else
                                RepDetail(2) = ""
                                If VB.Len(VB.Trim(Throw_Total_Footer(2))) = 0 Then Throw_Total_Footer(2) = 0
                                Throw_Total_Footer(2) = FormatAmount((Throw_Total_Footer(2) + 0), 2)

                            End If
                            Lvi = New System.Windows.Forms.ListViewItem(RepDetail)
                            ' The Tag is a semicolon-separated string: the "costcentreledger" key,
                            ' the cost-centre name, "ONE", an empty field, the account name, the
                            ' result of LoadOtherCurrencyLedger(""), and the as-on date.
                            Lvi.Tag = "costcentreledger;" & TranRec.Fields("Inm").Value & ";" & "ONE" & ";" & "" & ";" & TranRec.Fields("nm").Value & ";" & LoadOtherCurrencyLedger("") & ";" & ReportFilters.Item(6) & ";"
                            MastList.Items.Add(Lvi)
                        Else
                            ' Only reached when SubAmt is not positive. This extra test is what
                            ' keeps zero balances out of the "N" layout.
                            If SubAmt < 0 Then
                                RepDetail(0) = ""
                                RepDetail(1) = ""
                                RepDetail(2) = ""
                                RepDetail(0) = TranRec.Fields("nm").Value
                                If SubAmt < 0 Then
                                    RepDetail(1) = FormatAmount(SubAmt * -1, 2)
                                    If VB.Len(VB.Trim(Throw_Total_Footer(1))) = 0 Then Throw_Total_Footer(1) = 0
                                    Throw_Total_Footer(1) = FormatAmount((Throw_Total_Footer(1) + CDbl(SubAmt * -1)), 2)
                                Else
                                    RepDetail(1) = ""
                                    If VB.Len(VB.Trim(Throw_Total_Footer(1))) = 0 Then Throw_Total_Footer(1) = 0
                                    Throw_Total_Footer(1) = FormatAmount((Throw_Total_Footer(1) + 0), 2)
                                End If
                                If SubAmt > 0 Then
                                    RepDetail(2) = FormatAmount(SubAmt, 2)
                                    If VB.Len(VB.Trim(Throw_Total_Footer(2))) = 0 Then Throw_Total_Footer(2) = 0
                                    Throw_Total_Footer(2) = FormatAmount((Throw_Total_Footer(2) + CDbl(SubAmt)), 2)

                                Else
                                    RepDetail(2) = ""
                                    If VB.Len(VB.Trim(Throw_Total_Footer(2))) = 0 Then Throw_Total_Footer(2) = 0
                                    Throw_Total_Footer(2) = FormatAmount((Throw_Total_Footer(2) + 0), 2)

                                End If
                                Lvi = New System.Windows.Forms.ListViewItem(RepDetail)
                                Lvi.Tag = "costcentreledger;" & TranRec.Fields("Inm").Value & ";" & "ONE" & ";" & "" & ";" & TranRec.Fields("nm").Value & ";" & LoadOtherCurrencyLedger("") & ";" & ReportFilters.Item(6) & ";"
                                MastList.Items.Add(Lvi)
                            End If
                        End If


                    Else

                        ' This branch uses the same accumulation as the "N" loop but has no
                        ' no-transaction fallback. An account without transactions up to the date
                        ' keeps SubAmt at 0 and is listed with both amount columns blank.
                        While Not TempRec.EOF
                            If ReportOptions.reportAbort = True Then Exit Sub
                            PrgressBar.Value = (ProgressCounter / TempRec.RecordCount) * 100
                            ProgressCounter = ProgressCounter + 1

                            AmtWithOpeningBal = OpeningBal
                            If Subchk = 0 Then
                                SubAmt = AmtWithOpeningBal + FormatAmount((TempRec.Fields("amount").Value), DefaultInfoSettings.CurrencyDecimalPlace)
                                Subchk = 1
                            Else
                                SubAmtTotal = SubAmt + FormatAmount((TempRec.Fields("amount").Value), DefaultInfoSettings.CurrencyDecimalPlace)
                                SubAmt = SubAmtTotal
                            End If

                            TempRec.MoveNext()
                        End While

                        RepDetail(0) = ""
                        RepDetail(1) = ""
                        RepDetail(2) = ""
                        ' The line is labelled with the cost-centre name from the opening query,
                        ' not the account name. The account name only appears inside the Tag.
                        RepDetail(0) = TranRec.Fields("Inm").Value

                        If SubAmt < 0 Then
                            RepDetail(1) = FormatAmount(SubAmt * -1, 2)
                            If VB.Len(VB.Trim(Throw_Total_Footer(1))) = 0 Then Throw_Total_Footer(1) = 0
                            Throw_Total_Footer(1) = FormatAmount((Throw_Total_Footer(1) + CDbl(SubAmt * -1)), 2)
                        Else
                            RepDetail(1) = ""
                            If VB.Len(VB.Trim(Throw_Total_Footer(1))) = 0 Then Throw_Total_Footer(1) = 0
                            Throw_Total_Footer(1) = FormatAmount((Throw_Total_Footer(1) + 0), 2)
                        End If
                        If SubAmt > 0 Then
                            RepDetail(2) = FormatAmount(SubAmt, 2)
                            If VB.Len(VB.Trim(Throw_Total_Footer(2))) = 0 Then Throw_Total_Footer(2) = 0
                            Throw_Total_Footer(2) = FormatAmount((Throw_Total_Footer(2) + CDbl(SubAmt)), 2)

                        Else
                            RepDetail(2) = ""
                            If VB.Len(VB.Trim(Throw_Total_Footer(2))) = 0 Then Throw_Total_Footer(2) = 0
                            Throw_Total_Footer(2) = FormatAmount((Throw_Total_Footer(2) + 0), 2)

                        End If
                        Lvi = New System.Windows.Forms.ListViewItem(RepDetail)
                        Lvi.Tag = "costcentreledger;" & TranRec.Fields("Inm").Value & ";" & "ONE" & ";" & "" & ";" & TranRec.Fields("nm").Value & ";" & LoadOtherCurrencyLedger("") & ";" & ReportFilters.Item(6) & ";"
                        MastList.Items.Add(Lvi)

                    End If
                    TranRec.MoveNext()
                End While

            Else
                ' This branch runs when the cost centre has no opening rows at all. Every
                ' transaction for it is then summed into one figure for the whole cost centre.
                Dim DrAmt As Double
                Dim CrAmt As Double
                Dim CostSubAmt As Double
                Dim SubAmtrow As Double
                Dim SubAmtT As Double
                Dim TempCost As Long
                Dim TempAccount As Long
                Dim CostSql As String
                Dim CostRec As New ADODB.Recordset

                DrAmt = 0
                CostSubAmt = 0
                SubAmtrow = 0
                SubAmtT = 0
                TempCost = -1
                TempAccount = -1

                ' Unlike TempSql, this is grouped per account, so it returns one row per account
                ' with transactions. The account scope from filter 3 applies here to mastercode1.
                CostSql = "SELECT mastercode1,mastercode2,sum(value1) as amount from trancostcenter"
                CostSql = CostSql & " where mastercode2=" & MastRecordset.Fields("code").Value & " "
                CostSql = CostSql & " and dated <= " & FormatDateLiteral(CDate(ReportFilters(6)), 0, False) & ""
                If ReportFilters.Item(3) = "ONE" Then
                    CostSql = CostSql & " and  mastercode1 in (select code from master1 where mastertype=2 and  (name='" & VB.Replace(ReportFilters.Item(5) & "", "'", "''") & "' or alias='" & VB.Replace(ReportFilters.Item(5) & "", "'", "''") & "')) "
                ElseIf ReportFilters.Item(3) = "GROUP" Then
                    CostSql = CostSql & " and  mastercode1 in (select code from master1 where mastertype=2 and parentgrp in (" & cl(ReportFilters.Item(4), False) & " -1 ) ) "
                ElseIf ReportFilters.Item(3) = "SELECTED" Then
                    CostSql = CostSql & " and  mastercode1 in (" & ReportOptions.TempSelectedAccount & ") "
                End If
                CostSql = CostSql & " group by mastercode1,mastercode2"
                CostRec = QueryExecutor.RunSqlQueryReturn(CostSql, 1)
                ProgressCounter = 1
                If ReportFilters(7) = "N" Then
                    ' CostSubAmt runs across every account row, and DrAmt is always 0 here. For
                    ' example, accounts summing 300 and -100 give 200, shown as one credit line of
                    ' 200.00.
                    While Not CostRec.EOF
                        If ReportOptions.reportAbort = True Then Exit Sub
                        PrgressBar.Value = (ProgressCounter / CostRec.RecordCount) * 100
                        ProgressCounter = ProgressCounter + 1
                        DrAmt = OpeningBal
                        ' Each row overwrites these, so after the loop they hold the last account
                        ' read. If no row was read, they keep -1.
                        TempCost = (CostRec.Fields("mastercode2").Value)
                        TempAccount = (CostRec.Fields("mastercode1").Value)


                        If SubAmtrow = 0 Then
                            CostSubAmt = DrAmt + FormatAmount((CostRec.Fields("amount").Value), DefaultInfoSettings.CurrencyDecimalPlace)
                            SubAmtrow = 1
                        Else
                            SubAmtT = CostSubAmt + FormatAmount((CostRec.Fields("amount").Value), DefaultInfoSettings.CurrencyDecimalPlace)
                            CostSubAmt = SubAmtT
                        End If

                        CostRec.MoveNext()
                    End While
                    RepDetail(0) = ""
                    RepDetail(1) = ""
                    RepDetail(2) = ""
                    ' A combined total of zero adds no line in the "N" layout.
                    If CostSubAmt <> 0 Then
                        RepDetail(0) = MasterData.MasterCode2Name(TempCost)
                        If CostSubAmt < 0 Then
                            RepDetail(1) = FormatAmount(CostSubAmt * -1, 2)
                            If VB.Len(VB.Trim(Throw_Total_Footer(1))) = 0 Then Throw_Total_Footer(1) = 0
                            Throw_Total_Footer(1) = FormatAmount((Throw_Total_Footer(1) + CDbl(CostSubAmt * -1)), 2)
                        Else
                            RepDetail(1) = ""
                            If VB.Len(VB.Trim(Throw_Total_Footer(1))) = 0 Then Throw_Total_Footer(1) = 0
                            Throw_Total_Footer(1) = FormatAmount((Throw_Total_Footer(1) + 0), 2)
                        End If
                        If CostSubAmt > 0 Then
                            RepDetail(2) = FormatAmount(CostSubAmt, 2)
                            If VB.Len(VB.Trim(Throw_Total_Footer(2))) = 0 Then Throw_Total_Footer(2) = 0
                            Throw_Total_Footer(2) = FormatAmount((Throw_Total_Footer(2) + CDbl(CostSubAmt)), 2)

                        Else
                            RepDetail(2) = ""
                            If VB.Len(VB.Trim(Throw_Total_Footer(2))) = 0 Then Throw_Total_Footer(2) = 0
                            Throw_Total_Footer(2) = FormatAmount((Throw_Total_Footer(2) + 0), 2)

                        End If
                        Lvi = New System.Windows.Forms.ListViewItem(RepDetail)
                        ' Unlike the other Tags, this one passes the account-scope filter value
                        ' instead of "ONE", and names only the last account read.
                        Lvi.Tag = "costcentreledger;" & MasterData.MasterCode2Name(TempCost) & ";" & ReportFilters.Item(3) & ";" & "" & ";" & MasterData.MasterCode2Name(TempAccount) & ";" & LoadOtherCurrencyLedger("") & ";" & ReportFilters.Item(6) & ";"
                        MastList.Items.Add(Lvi)
                    End If
                Else
                    While Not CostRec.EOF
                        If ReportOptions.reportAbort = True Then Exit Sub
                        PrgressBar.Value = (ProgressCounter / CostRec.RecordCount) * 100
                        ProgressCounter = ProgressCounter + 1
                        DrAmt = OpeningBal
                        TempCost = (CostRec.Fields("mastercode2").Value)
                        TempAccount = (CostRec.Fields("mastercode1").Value)
                        If SubAmtrow = 0 Then
                            CostSubAmt = DrAmt + FormatAmount((CostRec.Fields("amount").Value), DefaultInfoSettings.CurrencyDecimalPlace)
                            SubAmtrow = 1
                        Else
                            SubAmtT = CostSubAmt + FormatAmount((CostRec.Fields("amount").Value), DefaultInfoSettings.CurrencyDecimalPlace)
                            CostSubAmt = SubAmtT
                        End If

                        CostRec.MoveNext()
                    End While
                    RepDetail(0) = ""
                    RepDetail(1) = ""
                    RepDetail(2) = ""
                    ' The label comes from the outer cost-centre code, so it is valid even when no
                    ' transaction rows were read. A line is added even if the total is zero.
                    RepDetail(0) = MasterData.MasterCode2Name(MastRecordset.Fields("code").Value)

                    If CostSubAmt < 0 Then
                        RepDetail(1) = FormatAmount(CostSubAmt * -1, 2)
                        If VB.Len(VB.Trim(Throw_Total_Footer(1))) = 0 Then Throw_Total_Footer(1) = 0
                        Throw_Total_Footer(1) = FormatAmount((Throw_Total_Footer(1) + CDbl(CostSubAmt * -1)), 2)
                    Else
                        RepDetail(1) = ""
                        If VB.Len(VB.Trim(Throw_Total_Footer(1))) = 0 Then Throw_Total_Footer(1) = 0
                        Throw_Total_Footer(1) = FormatAmount((Throw_Total_Footer(1) + 0), 2)
                    End If
                    If CostSubAmt > 0 Then
                        RepDetail(2) = FormatAmount(CostSubAmt, 2)
                        If VB.Len(VB.Trim(Throw_Total_Footer(2))) = 0 Then Throw_Total_Footer(2) = 0
                        Throw_Total_Footer(2) = FormatAmount((Throw_Total_Footer(2) + CDbl(CostSubAmt)), 2)

                    Else
                        RepDetail(2) = ""
                        If VB.Len(VB.Trim(Throw_Total_Footer(2))) = 0 Then Throw_Total_Footer(2) = 0
                        Throw_Total_Footer(2) = FormatAmount((Throw_Total_Footer(2) + 0), 2)

                    End If
                    Lvi = New System.Windows.Forms.ListViewItem(RepDetail)
                    ' When CostRec was empty, TempAccount is still -1, and that is what
                    ' MasterCode2Name receives for the account part of the Tag.
                    Lvi.Tag = "costcentreledger;" & MasterData.MasterCode2Name(MastRecordset.Fields("code").Value) & ";" & "ONE" & ";" & "" & ";" & MasterData.MasterCode2Name(TempAccount) & ";" & LoadOtherCurrencyLedger("") & ";" & ReportFilters.Item(6) & ";"
                    MastList.Items.Add(Lvi)

                End If
            End If

            ' Advancing the outer recordset ends the loop after the last cost centre the scope
            ' filter matched.
            MastRecordset.MoveNext()
        End While
        ' Both flags are left True on this exit too, the same state the early return at the top
        ' sets. The progress bar is hidden, and DoEvents lets the form repaint before the method
        ' returns.
        ReportOptions.tmpentercnt = True
        ReportOptions.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()

    End Sub

End Class
