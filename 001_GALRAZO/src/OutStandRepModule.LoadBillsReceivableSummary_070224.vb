' Builds a per-party bills receivable summary in a ListView. It resets headers and columns from
' the positional ReportFilters list, then builds one nested SQL statement over masteropening: the
' inner rows are bills, the middle level is each reference and the outer level is each party. It
' runs the statement through RunSqlQueryReturn and fills one row per party with a non-zero pending
' balance, adding each amount column into Throw_Total_Footer. It shares the reportAbort and
' tmpentercnt flags, and TempSelectedAccount, with the rest of the class; each row's Tag carries a
' filter string for opening that party's bill-wise detail.
Imports System.Data.SQLite
Imports ADODB
Partial Public Class OutStandRepModule

#Region "Bills Receivable Summary"

    ''' <summary>
    ''' ReportReload is ByRef so it can act as a guard across calls; it is set True on every full
    ''' run.
    ''' </summary>
    Public Sub LoadBillsReceivableSummary_070224(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim i As Long
        ' With the refresh box ticked and a report already loaded, the sub only sets the abort
        ' flags, hides the progress bar and returns, leaving the list as it was.
        If RefreshReport.Checked = True And ReportReload = True Then
            tmpentercnt = True : reportAbort = True : PrgressBar.Visible = False
            Application.DoEvents() : Exit Sub
        End If
        ReportReload = True
        LableHading.Text = "Bills Receivable Summary"
        MastList.Items.Clear() : MastList.Columns.Clear() : MastList.Refresh()
        ' Throw_Total_Footer is indexed by column position, so the columns added below must follow
        ' the same order that cnt2 takes when rows are filled.
        Call LoadHeaderFooterNew(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer) '@511  Footer and column clean and label clean
        MastList.Columns.Add("Party", 300, HorizontalAlignment.Left)
        ' Column order is Party, optional Account Group (filter 10), Reference Amt., Pending Amt.,
        ' then Over Due and Undue when filter 7 is "Y"; e.g. with both options on, Pending is
        ' column 3.
        If ReportFilters(10) = "Y" Then MastList.Columns.Add("Account Group", 130, HorizontalAlignment.Left)
        MastList.Columns.Add("Reference Amt.", 150, HorizontalAlignment.Right)
        MastList.Columns.Add("Pending Amt.", 150, HorizontalAlignment.Right)
        If ReportFilters(7) = "Y" Then MastList.Columns.Add("Over Due Amt.", 150, HorizontalAlignment.Right)
        If ReportFilters(7) = "Y" Then MastList.Columns.Add("Undue  Amt.", 150, HorizontalAlignment.Right)
        ' SELECTED has no branch in this chain, so Lbl_Header2 gets no text from this line for
        ' that scope.
        If ReportFilters(0) = "ALL" Then Lbl_Header2.Text = "All Accounts" Else If ReportFilters(0) = "GROUP" Then Lbl_Header2.Text = "Group Name : " & ReportFilters(1) Else If ReportFilters(0) = "ONE" Then Lbl_Header2.Text = "Account Name : " & ReportFilters(2) Else If ReportFilters(0) = "CATEGORY" Then Lbl_Header2.Text = "Category Name : " & ReportFilters(2)
        ' When Comp_CompanyDateType is Use_Both, dates go through BothDateFormat; otherwise they
        ' are shown as dd-MM-yyyy.
        If Comp_CompanyDateType = Use_Both Then Lbl_Header5.Text = "Report Date As On : " & BothDateFormat(CDate(ReportFilters(5))) Else Lbl_Header5.Text = "Report Date As On : " & Format(CDate(ReportFilters(5)), "dd-MM-yyyy") '@392
        If Comp_CompanyDateType = Use_Both Then Lbl_Header4.Text = "From : " & BothDateFormat(CDate(ReportFilters(3))) & " To : " & BothDateFormat(CDate(ReportFilters(4))) Else Lbl_Header4.Text = "From : " & Format(CDate(ReportFilters(3)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(4)), "dd-MM-yyyy")
        '-----------------------------------------------------------------
        Dim Rowdata(30) As String : Dim Lvi As ListViewItem
        Dim sql As String = " Select mastercode,pname,accgrp,sum(amount) as refAmt,sum(amt1) as a1,sum(amt2) as a2,sum(amt3) as a3,sum(amt4) as a4,sum(pending) as pendAmt,sum(unDue) as unDueAmt,sum(ovrDue) as ovrDueAmt from "
        ' Within a reference, amount is summed across its bill rows, so two new-ref rows on one
        ' refcode add together; the correlated columns use max instead.
        sql += " (select mastercode,pname,accgrp,refcode,CurrCode,sum(amount) as amount,max(amt1) as amt1,max(amt2) as amt2,max(amt3) as amt3,max(amt4) as amt4,max(pending) as pending,max(unDue) as unDue,max(ovrDue) as ovrDue from "
        sql += " (select mastercode,refcode,CurrCode,vchcode,vchtype,refno,dated,duedate,amount,orginalbillamt,"
        sql += " (select Name from master1 where code=masteropening.mastercode) as pname,"
        sql += " (select name from master1 as m where m.code in (select parentgrp from master1 where code=masteropening.mastercode)) as accgrp,"

        ' Each subquery runs once per inner bill row. The middle query keeps one value per
        ' reference and the outer query sums those per account, so each reference counts once.
        sql += " (select sum(amount) from masteropening as m1 where m1.refcode=masteropening.refcode and m1.method in('new ref.','Append Ref.','Advance')" '@382
        ' amt1 sums the entries that create or extend the reference, dated on or before the as-on
        ' date (filter 5).
        sql += " and dated <= " & FormatDateDB(CDate(ReportFilters(5)), 0, False) & ") as amt1,"

        ' amt2 sums the adjustments up to the as-on date; the loop adds a1 and a2 to get the
        ' pending balance, e.g. a1 = 1000 and a2 = -400 give 600.
        sql += " (select sum(amount) from masteropening as m1 where m1.refcode=masteropening.refcode and m1.method in('Adj. Ref.') "
        sql += " and dated <= " & FormatDateDB(CDate(ReportFilters(5)), 0, False) & ") as amt2,"

        sql += " (select sum(amount) from masteropening as m1 where m1.refcode=masteropening.refcode and m1.method in('new ref.','Append Ref.','Advance')" '@382
        ' amt3 filters on duedate, not dated, so it counts only bill amounts whose due date has
        ' passed by the as-on date.
        sql += " and duedate <= " & FormatDateDB(CDate(ReportFilters(5)), 0, False) & ") as amt3,"


        sql += " (select sum(amount) from masteropening as m1 where m1.refcode=masteropening.refcode and m1.method in('Adj. Ref.') "
        ' The due-date test uses the outer bill row's duedate, so adjustments enter amt4 only when
        ' that bill is itself due; the loop shows a3 + a4 as the overdue amount.
        sql += " and dated <= " & FormatDateDB(CDate(ReportFilters(5)), 0, False) & " and masteropening.duedate <= " & FormatDateDB(CDate(ReportFilters(5)), 0, False) & ") as amt4,"

        ' This sum matches on refno, party, currency and refcode together, and is limited to the
        ' From/To range (filters 3 and 4).
        sql += " (select sum(amount) from masteropening as m1 where m1.refno=masteropening.refno and m1.mastercode=masteropening.mastercode"
        sql += " and m1.CurrCode=masteropening.CurrCode and m1.refcode=masteropening.refcode"
        ' When filter 11 is "N", only entries with vchcode 0, or whose voucher has v21 = 0 in
        ' tran1, are counted; the same test is repeated in each subquery and in the main WHERE
        ' clause.
        If ReportFilters(11) = "N" Then sql += " and (m1.vchcode in(select m.vchcode from tran1 as m where m.v21=0) or m1.vchcode=0)   "  '@352
        sql += " and dated >= " & FormatDateDB(CDate(ReportFilters(3)), 0, False) & " and dated <= " & FormatDateDB(CDate(ReportFilters(4)), 0, False) & " ) as pending,  "

        sql += " (select sum(amount) from masteropening as m1 where m1.refno=masteropening.refno and m1.mastercode=masteropening.mastercode"
        sql += " and m1.CurrCode=masteropening.CurrCode and m1.refcode=masteropening.refcode"
        If ReportFilters(11) = "N" Then sql += " and (m1.vchcode in(select m.vchcode from tran1 as m where m.v21=0) or m1.vchcode=0) " '@352
        ' unDue counts entries in range, dated by the as-on date, whose outer bill's due date
        ' falls after the as-on date.
        sql += " and dated >= " & FormatDateDB(CDate(ReportFilters(3)), 0, False) & " and dated <= " & FormatDateDB(CDate(ReportFilters(4)), 0, False) & " and dated <= " & FormatDateDB(CDate(ReportFilters(5)), 0, False) & " and masteropening.duedate > " & FormatDateDB(CDate(ReportFilters(5)), 0, False) & ") as unDue,"

        sql += " (select sum(amount) from masteropening as m1 where m1.refno=masteropening.refno and m1.mastercode=masteropening.mastercode"
        sql += " and m1.CurrCode=masteropening.CurrCode and m1.refcode=masteropening.refcode"
        If ReportFilters(11) = "N" Then sql += " and (m1.vchcode in(select m.vchcode from tran1 as m where m.v21=0) or m1.vchcode=0)   " '@352
        sql += " and dated >= " & FormatDateDB(CDate(ReportFilters(3)), 0, False) & " and dated <= " & FormatDateDB(CDate(ReportFilters(4)), 0, False) & " and duedate <= " & FormatDateDB(CDate(ReportFilters(5)), 0, False) & ") as ovrDue"


        ' Only positive creating rows drive the inner level, so a reference appears only through
        ' its bill rows.
        sql += " from masteropening where method in('new ref.','Append Ref.','Advance') and amount>0 " '@382
        If SalesManBroker = True Then
            If ReportFilters(8) = "Y" Then
                ' The salesman name is turned into a code with master type 19 and matched against
                ' any of the three salesman slots.
                sql += " and (saleman1=" & MasterName2Code(ReportFilters(9), 19, 0) & " or saleman2=" & MasterName2Code(ReportFilters(9), 19, 0) & " or saleman3=" & MasterName2Code(ReportFilters(9), 19, 0) & ") "
            End If
        End If


        If ReportFilters(0) = "ALL" Then sql += ""
        If ReportFilters(0) = "GROUP" Then sql += " and mastercode in (select code from master1 where mastertype=2 and parentgrp in (" & getFromGroup(ReportFilters(1), False) & "-1))   "
        ' Single quotes are doubled so the account name or alias can be embedded in the SQL
        ' literal.
        If ReportFilters(0) = "ONE" Then sql += " and mastercode in (select code from master1 where  mastertype=2  and (name='" & Replace(ReportFilters(2), "'", "''") & "' or alias='" & Replace(ReportFilters(2), "'", "''") & "') )   "
        ' TempSelectedAccount is inserted as it stands, so it must already be a comma-separated
        ' list of codes.
        If ReportFilters(0) = "SELECTED" Then sql += " and mastercode in (" & TempSelectedAccount & ")   "
        If ReportFilters(0) = "CATEGORY" Then
            sql += " and mastercode in(select mastercode from mastercategory where catecode in (" & MasterName2Code(ReportFilters(2), 101, 0) & "))   "
        End If
        sql += " and dated >= " & FormatDateDB(CDate(ReportFilters(3)), 0, False) & " and dated <= " & FormatDateDB(CDate(ReportFilters(4)), 0, False) & ""
        If ReportFilters(11) = "N" Then sql += " and (vchcode in (select m.vchcode from tran1 as m where m.v21=0) or vchcode=0)  "  '@352

        sql += " ) as v0 group by mastercode,pname,accgrp,refcode,CurrCode ) as v group by mastercode,pname,accgrp "

        '--------------------------------------------------------------------
        Dim cnt2 As Integer = 0
        Dim OutStandSummRep As ADODB.Recordset = New ADODB.Recordset
        ' The recordset's RecordCount drives the progress bar in the loop below.
        OutStandSummRep = RunSqlQueryReturn(sql, 1)
        i = 1
        Dim CurBal As Double = 0, PreBal As Double = 0, dr As Double = 0, NewDrBal As Double = 0, cr As Double = 0, NewCrBal As Double = 0
        Dim a4 As Double = 0
        Dim unDueAmt As Double = 0
        While OutStandSummRep.EOF = False
            ' On abort, the recordset is closed and the sub exits; the rows already added stay in
            ' the list and the footer totals stay partial.
            If reportAbort Then OutStandSummRep.Close() : Exit Sub '@471 @440
            ' The progress value is the share of rows read so far; e.g. the 3rd of 12 rows gives
            ' 25.
            PrgressBar.Value = CInt((i / OutStandSummRep.RecordCount) * 100) : i = i + 1
            Rowdata(0) = "" : Rowdata(1) = "" : Rowdata(2) = "" : Rowdata(3) = "" : Rowdata(4) = "" : Rowdata(5) = "" : Rowdata(6) = "" : Rowdata(7) = "" : Rowdata(8) = "" : Rowdata(9) = "" : Rowdata(10) = ""
            cnt2 = 0
            PreBal = 0 : CurBal = 0 : a4 = 0 : dr = 0 : cr = 0
            If IsDBNull(OutStandSummRep.Fields("a1").Value) = False Then PreBal = OutStandSummRep.Fields("a1").Value
            If IsDBNull(OutStandSummRep.Fields("a2").Value) = False Then CurBal = OutStandSummRep.Fields("a2").Value
            CurBal = PreBal + CurBal
            If IsDBNull(OutStandSummRep.Fields("a3").Value) = False Then dr = OutStandSummRep.Fields("a3").Value
            If IsDBNull(OutStandSummRep.Fields("a4").Value) = False Then a4 = OutStandSummRep.Fields("a4").Value
            cr = dr + a4
            ' A party whose a1 + a2 comes to zero is skipped entirely and adds nothing to the
            ' footer totals.
            If CurBal <> 0 Then
                Rowdata(cnt2) = OutStandSummRep.Fields("pname").Value : cnt2 = cnt2 + 1
                If ReportFilters(10) = "Y" Then Rowdata(cnt2) = OutStandSummRep.Fields("accgrp").Value : cnt2 = cnt2 + 1
                Rowdata(cnt2) = FormatAmount(OutStandSummRep.Fields("refAmt").Value, 2)
                ' An empty footer slot is seeded with 0 so CDbl never reads a blank string; totals
                ' are kept as formatted strings and read back on each row.
                If Len(Trim(Throw_Total_Footer(cnt2))) = 0 Then Throw_Total_Footer(cnt2) = 0
                Throw_Total_Footer(cnt2) = FormatAmount(CDbl(Throw_Total_Footer(cnt2)) + CDbl(OutStandSummRep.Fields("refAmt").Value), 2)
                cnt2 = cnt2 + 1
                Rowdata(cnt2) = FormatAmount(CurBal, 2)
                If Len(Trim(Throw_Total_Footer(cnt2))) = 0 Then Throw_Total_Footer(cnt2) = 0
                Throw_Total_Footer(cnt2) = FormatAmount(CDbl(Throw_Total_Footer(cnt2)) + CurBal, 2)
                cnt2 = cnt2 + 1

                If ReportFilters(7) = "Y" Then
                    ' A negative overdue amount is shown and totalled as a positive one; e.g. cr =
                    ' -250 adds 250.
                    If cr < 0 Then
                        Rowdata(cnt2) = FormatAmount(cr * -1, 2)
                        If Len(Trim(Throw_Total_Footer(cnt2))) = 0 Then Throw_Total_Footer(cnt2) = 0
                        Throw_Total_Footer(cnt2) = FormatAmount(CDbl(Throw_Total_Footer(cnt2)) + (cr * -1), 2)
                        cnt2 = cnt2 + 1
                    Else
                        Rowdata(cnt2) = FormatAmount(cr, 2)
                        If Len(Trim(Throw_Total_Footer(cnt2))) = 0 Then Throw_Total_Footer(cnt2) = 0
                        Throw_Total_Footer(cnt2) = FormatAmount(CDbl(Throw_Total_Footer(cnt2)) + cr, 2)
                        cnt2 = cnt2 + 1
                    End If
                End If

                If ReportFilters(7) = "Y" Then
                    ' A null undue sum is shown as 0.00, which keeps the column count equal to the
                    ' header count.
                    If IsDBNull(OutStandSummRep.Fields("unDueAmt").Value) = False Then
                        unDueAmt = OutStandSummRep.Fields("unDueAmt").Value
                        Rowdata(cnt2) = FormatAmount(unDueAmt, 2)
                        If Len(Trim(Throw_Total_Footer(cnt2))) = 0 Then Throw_Total_Footer(cnt2) = 0
                        Throw_Total_Footer(cnt2) = FormatAmount(CDbl(Throw_Total_Footer(cnt2)) + CDbl(OutStandSummRep.Fields("unDueAmt").Value), 2)
                        cnt2 = cnt2 + 1
                    Else
                        Rowdata(cnt2) = FormatAmount(0, 2)
                        If Len(Trim(Throw_Total_Footer(cnt2))) = 0 Then Throw_Total_Footer(cnt2) = 0
                        Throw_Total_Footer(cnt2) = FormatAmount(CDbl(Throw_Total_Footer(cnt2)) + 0, 2)
                        cnt2 = cnt2 + 1
                    End If
                End If

                Lvi = New ListViewItem(Rowdata)
                ' The Tag is a semicolon list: a report name, scope ONE, this party's name, and
                ' the date, salesman and other filters carried through for the drill-down.
                Lvi.Tag = "OutstandingBillsReceivable;ONE;;" & OutStandSummRep.Fields("pname").Value & ";" & "ALL;" & ";" & ReportFilters(6) & ";" & ReportFilters(3) & ";" & ReportFilters(4) & ";" & ReportFilters(5) & ";" & "Name;" & "0;" & "N;" & "N;" & "N;" & "N;" & "N;" & "N;" & "N;" & "" & ReportFilters(8) & ";" & ReportFilters(9) & ";" & "N;" & "N;" & "N;"
                MastList.Items.Add(Lvi)
            End If
            OutStandSummRep.MoveNext()
        End While
        OutStandSummRep.Close()
        '----------------------------------------------------------------------
        MastList.View = View.Details : MastList.GridLines = True : MastList.FullRowSelect = True

        ' The key "BillsReceivableSummary" passed to MyListViewPropertySet is specific to this
        ' report.
        Call MyListViewPropertySet("BillsReceivableSummary", MastList)
        ' reportAbort is left True after a normal finish, the same as after the early exit at the
        ' top.
        reportAbort = True : PrgressBar.Visible = False : Application.DoEvents()
    End Sub

#End Region

End Class
