' Builds the Bills Receivable Summary in a ListView, with one row per party showing reference and
' pending amounts, optional overdue and undue amounts and an optional last receipt. A first query
' picks the parties that have positive new, appended or advance references dated in the from–to
' range, under the branch, salesman, voucher and scope filters, and fetches each party's latest
' receipt. Then, for each party, a second query totals that party's references as of the as-on
' date. The column layout, the row array and Throw_Total_Footer share one column index, so
' optional columns must be added and filled in the same order. A call made with the refresh box
' checked after ReportReload is set only raises the abort flag, which the row loop checks.
Option Strict Off
Option Explicit On

Imports ADODB
Partial Public Class OutStandRepModule


    ''' <summary>
    ''' ReportFilters is read by position: 0 is the scope, 1 the group name, 2 the account or
    ''' category name, 3 and 4 the from and to dates, and 5 the as-on date. 6 is the "Due" mode, 7
    ''' adds the overdue and undue columns, 8 and 9 are the salesman filter and name, 10 adds the
    ''' group column, 11 set to "N" keeps only vouchers with v21=0, and 12 adds the last receipt
    ''' column.
    ''' </summary>
    Public Sub LoadBillsReceivableSummary(ByRef LableHading As System.Windows.Forms.Label, _
                                          ByRef PrgressBar As System.Windows.Forms.ProgressBar, _
                                          ByRef MastList As System.Windows.Forms.ListView, _
                                          ByRef ReportFilters As ArrayList, _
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
                                          ByRef RefreshReport As System.Windows.Forms.CheckBox, _
                                          ByRef ReportReload As Boolean)
        ' This constant is compared with AppGlobals.Comp_CompanyDateType to choose between as_ and
        ' a plain dd-MM-yyyy format for every date shown.
        Const BSDate As String = CompanyDateTypeAD
        Dim zz As Long

        ' The first call sets ReportReload, so a later call made while the refresh box is checked
        ' stops here. It raises reportAbort and tmpentercnt and hides the progress bar instead of
        ' building the report again.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            ' DoEvents lets the hidden progress bar repaint before returning.
            System.Windows.Forms.Application.DoEvents()
            Exit Sub
        Else
            ReportReload = True

        End If


        LableHading.Text = "Bills Receivable Summary"
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()
        ' Resets the header and footer labels and the footer totals before any totals are added to
        ' Throw_Total_Footer below.
        ReportHeaderFooter(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        Dim SQLQuery As String = ""
        ' The branch fragment is appended to both the party query and the per-party query, so the
        ' two apply the same branch filter; "ALL" leaves it empty.
        If AppGlobals.ReportBranchName <> "ALL" Then
            SQLQuery = SQLQuery & " and seriescode in (" & Branch2Code(AppGlobals.ReportBranchName, False) & " ) "
        End If
        'Party
        MastList.Columns.Add("Party", 300, HorizontalAlignment.Left)

        If ReportFilters(10) = "Y" Then
            MastList.Columns.Add("Account Group", 130, HorizontalAlignment.Left)
        End If

        MastList.Columns.Add("Reference Amt.", 150, HorizontalAlignment.Right)

        MastList.Columns.Add("Pending Amt.", 150, HorizontalAlignment.Right)

        ' Flag 7 adds two columns, Over Due and Undue, and the row-filling code below also writes
        ' two cells under the same flag.
        If ReportFilters(7) = "Y" Then
            MastList.Columns.Add("Over Due Amt.", 150, HorizontalAlignment.Right)
        End If

        If ReportFilters(7) = "Y" Then
            MastList.Columns.Add("Undue  Amt.", 150, HorizontalAlignment.Right)
        End If

        If ReportFilters(12) = "Y" Then
            MastList.Columns.Add("Last Receipt", 300, HorizontalAlignment.Left)

        End If

        listviewsummarydesin(MastList)

        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True

        ' Called after all optional columns exist, under the key "BillsReceivableSummary".
        GetSetting_ReportColumnSetting("BillsReceivableSummary", MastList)

        ' "SELECTED" has no branch here, so Lbl_Header2 keeps the text ReportHeaderFooter gave it.
        If ReportFilters(0) = "ALL" Then
            Lbl_Header2.Text = "All Accounts"
        ElseIf ReportFilters(0) = "GROUP" Then
            Lbl_Header2.Text = "Group Name : " & ReportFilters(1)
        ElseIf ReportFilters(0) = "ONE" Then
            Lbl_Header2.Text = "Account Name : " & ReportFilters(2)
        ElseIf ReportFilters(0) = "CATEGORY" Then
            Lbl_Header2.Text = "Category Name : " & ReportFilters(2)
        End If
        If AppGlobals.Comp_CompanyDateType = BSDate Then
            Lbl_Header5.Text = "Report Date As On : " & as_(CDate(ReportFilters(5)))
        Else
            Lbl_Header5.Text = "Report Date As On : " & Format(CDate(ReportFilters(5)), "dd-MM-yyyy")
        End If


        If AppGlobals.Comp_CompanyDateType = BSDate Then
            Lbl_Header4.Text = "From : " & as_(CDate(ReportFilters(3))) & " To : " & as_(CDate(ReportFilters(4)))
        Else
            Lbl_Header4.Text = "From : " & Format(CDate(ReportFilters(3)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(4)), "dd-MM-yyyy")
        End If

        Dim itmlst(30) As String
        Dim itm As ListViewItem
        Dim qry As String
        Dim ObjTran As Recordset = New Recordset
        Dim ObjTrans As Recordset = New Recordset
        qry = " select * from ( select code,name,parentgrp,(select m1.name from master1 as m1 where m1.code=master1.parentgrp) as accgrp"
        ' The three subqueries use the same filter and order (dated desc, vchno desc, vchcode
        ' desc), so they read the same latest type-14 tran2 row up to the as-on date: its number,
        ' date and v8 amount.
        qry = qry & " ,(select top 1 vchno from tran2 where vchtype=14 and dated <= " & PeriodTo_Date(CDate(ReportFilters(5)), 0, False) & " and  mastercode1=master1.code order by dated desc,vchno desc,vchcode desc) as recvchno"
        qry = qry & " ,(select top 1 dated from tran2 where vchtype=14 and dated <= " & PeriodTo_Date(CDate(ReportFilters(5)), 0, False) & " and  mastercode1=master1.code order by dated desc,vchno desc,vchcode desc) as recdated"
        qry = qry & " ,(select top 1 v8 from tran2 where vchtype=14 and dated <= " & PeriodTo_Date(CDate(ReportFilters(5)), 0, False) & " and  mastercode1=master1.code order by dated desc,vchno desc,vchcode desc) as recv8"
        qry = qry & " from master1 where code in ( "
        ' A party qualifies only through rows with method new ref., Append Ref. or Advance and a
        ' positive amount; the branch, salesman, date-range and v21 conditions below extend this
        ' same inner WHERE.
        qry = qry & " select mastercode  from masteropening    LEFT JOIN tran1 t   ON t.vchcode  =  MasterOpening.VchCode  where method in ('new ref.','Append Ref.','Advance') and MasterOpening.amount>0 " & SQLQuery
        If gCurrCompSetting.SalesManBroker = True Then
            If ReportFilters(8) = "Y" Then

                qry = qry & " and (saleman1=" & ServiceM.MasterName2Code(CStr(ReportFilters(9)), 19, 0) & " or saleman2=" & ServiceM.MasterName2Code(CStr(ReportFilters(9)), 19, 0) & " or saleman3=" & ServiceM.MasterName2Code(CStr(ReportFilters(9)), 19, 0) & ") "

            End If
        End If
        ' The reference date range uses filters 3 and 4, while the receipt lookup above uses the
        ' as-on date in filter 5.
        qry = qry & " and MasterOpening.dated >= " & PeriodTo_Date(CDate(ReportFilters(3)), 0, False) & " and MasterOpening.dated <= " & PeriodTo_Date(CDate(ReportFilters(4)), 0, False) & ""

        If ReportFilters(11) = "N" Then
            qry = qry & " and (MasterOpening.vchcode in (select m.vchcode from tran1 as m where m.v21=0) or MasterOpening.vchcode=0 )  "
        End If
        qry = qry & " ) ) as v "

        If ReportFilters(0) = "ALL" Then
            qry = qry & ""
        ElseIf ReportFilters(0) = "GROUP" Then
            ' The literal -1 is placed right after the text from SubGroups inside the IN list.
            qry = qry & " where  parentgrp in (" & SubGroups(CStr(ReportFilters(1)), False) & "-1)  "
        ElseIf ReportFilters(0) = "ONE" Then
            qry = qry & " where code = " & ServiceM.MasterName2Code(CStr(ReportFilters(2)), 2, 0) & " "
        ElseIf ReportFilters(0) = "SELECTED" Then
            ' AppGlobals.TempSelectedAccount must already hold a comma-separated list of account
            ' codes when this scope is used.
            qry = qry & " where code in (" & AppGlobals.TempSelectedAccount & ")   "
        ElseIf ReportFilters(0) = "CATEGORY" Then
            qry = qry & " where code in (select mastercode from mastercategory where catecode in (" & ServiceM.MasterName2Code(CStr(ReportFilters(2)), 101, 0) & "))   "
        End If

        ' Rows come back sorted by party name, which sets the row order of the report.
        qry = qry & " order by name"
        ObjTrans = MDL.RunSqlQueryReturn(qry, 1)
        zz = 1

        ' q and r take a1 and a2, and u = q + r is the pending amount. s and t take a3 and a4, and
        ' v = s + t is the overdue amount. w is the column cursor into itmlst and
        ' Throw_Total_Footer.
        Dim q As Double = 0
        Dim r As Double = 0
        Dim s As Double = 0
        Dim t As Double = 0
        Dim u As Double = 0
        Dim v As Double = 0
        Dim w As Integer = 0
        Dim recvchno As String = ""

        MastList.BeginUpdate()
        If ObjTrans.RecordCount > 0 Then

            Do While Not ObjTrans.EOF
                ' EndUpdate is called before leaving so the ListView is not left with updates
                ' suspended.
                If AppGlobals.reportAbort = True Then MastList.EndUpdate() : Exit Sub
                ' zz starts at 1 and counts the current row, so with 4 parties the bar reads 25,
                ' 50, 75 and then 100.
                PrgressBar.Value = (zz / ObjTrans.RecordCount) * 100
                zz += 1
                recvchno = ""
                ' The last-receipt text is built as "number ; date ; amount". Each part is added
                ' only when its field is not null.
                If IsDBNull(ObjTrans.Fields("recvchno").Value) = False Then recvchno = recvchno + Trim(ObjTrans.Fields("recvchno").Value)
                If AppGlobals.Comp_CompanyDateType = BSDate Then

                    If IsDBNull(ObjTrans.Fields("recdated").Value) = False Then recvchno = recvchno + " ; " & as_(CDate(ObjTrans.Fields("recdated").Value))

                Else
                    If IsDBNull(ObjTrans.Fields("recdated").Value) = False Then recvchno = recvchno + " ; " & Format(ObjTrans.Fields("recdated").Value, "dd-MM-yyyy")
                End If

                If IsDBNull(ObjTrans.Fields("recdated").Value) = False Then
                    ' The amount is shown without sign, so -1500 and 1500 both show as 1500 with
                    ' two decimals. A zero v8 adds no amount part.
                    If ObjTrans.Fields("recv8").Value < 0 Then recvchno = recvchno + " ; " & Format_Num(CDbl(ObjTrans.Fields("recv8").Value * -1), 2)
                    If ObjTrans.Fields("recv8").Value > 0 Then recvchno = recvchno + " ; " & Format_Num(CDbl(ObjTrans.Fields("recv8").Value), 2)
                End If


                ' One query per account. a1 sums each row's reference's new, append and advance
                ' amounts dated up to the as-on date, and a2 sums its Adj. Ref. amounts to that
                ' date. a3 and a4 do the same for a bill due by the as-on date: an adjustment goes
                ' by the due date of the bill it settles, as undue does. The subqueries
                ' match by refcode, not by row, and each reference's values are counted once
                ' for the account.
                qry = " Select mastercode,sum(amount) as refAmt,sum(amt1) as a1,sum(amt2) as a2,sum(amt3) as a3,sum(amt4) as a4,sum(pending) as pendAmt,sum(unDue) as unDueAmt,sum(ovrDue) as ovrDueAmt from "
                ' Every row of one reference carries the same subquery values, so max takes them
                ' once. For example, rows of 1000 and 200 both carry amt1 1200; sum would give
                ' 2400, while max gives 1200. Only amount itself is summed.
                qry = qry & " (select mastercode,refcode,CurrCode,sum(amount) as amount,max(amt1) as amt1,max(amt2) as amt2,max(amt3) as amt3,max(amt4) as amt4,max(pending) as pending,max(unDue) as unDue,max(ovrDue) as ovrDue from "
                qry = qry & " (select mastercode,MasterOpening.refcode,MasterOpening.CurrCode,MasterOpening.vchcode,MasterOpening.vchtype,refno,MasterOpening.dated,duedate,MasterOpening.amount,orginalbillamt,"
                qry = qry & " (select sum(amount) from masteropening as m1 where m1.refcode=masteropening.refcode and m1.method in('new ref.','Append Ref.','Advance')" & " and dated <= " & PeriodTo_Date(CDate(ReportFilters(5)), 0, False) & ") as amt1,"
                qry = qry & " (select sum(amount) from masteropening as m1 where m1.refcode=masteropening.refcode and m1.method in('Adj. Ref.') " & " and dated <= " & PeriodTo_Date(CDate(ReportFilters(5)), 0, False) & ") as amt2,"

                qry = qry & " (select sum(amount) from masteropening as m1 where m1.refcode=masteropening.refcode and m1.method in('new ref.','Append Ref.','Advance')" & " and duedate <= " & PeriodTo_Date(CDate(ReportFilters(5)), 0, False) & ") as amt3,"
                qry = qry & " (select sum(amount) from masteropening as m1 where m1.refcode=masteropening.refcode and m1.method in('Adj. Ref.') " & " and dated <= " & PeriodTo_Date(CDate(ReportFilters(5)), 0, False) & " and masteropening.duedate <= " & PeriodTo_Date(CDate(ReportFilters(5)), 0, False) & ") as amt4,"


                ' The pending, unDue and ovrDue subqueries also match on CurrCode and limit rows
                ' to the from–to range and the v21 rule, unlike amt1 to amt4.
                qry = qry & " (select sum(amount) from masteropening as m1 where m1.CurrCode=masteropening.CurrCode and m1.refcode=masteropening.refcode "
                If ReportFilters(11) = "N" Then
                    qry = qry & " and (m1.vchcode in(select m.vchcode from tran1 as m where m.v21=0) or m1.vchcode=0)   "
                End If
                qry = qry & " and dated >= " & PeriodTo_Date(CDate(ReportFilters(3)), 0, False) & " and dated <= " & PeriodTo_Date(CDate(ReportFilters(4)), 0, False) & "" & " ) as pending,  "
                qry = qry & " (select sum(amount) from masteropening as m1 where m1.CurrCode=masteropening.CurrCode and m1.refcode=masteropening.refcode"
                If ReportFilters(11) = "N" Then
                    qry = qry & " and (m1.vchcode in(select m.vchcode from tran1 as m where m.v21=0) or m1.vchcode=0) "
                End If
                ' Undue counts rows dated in the range and up to the as-on date whose outer row's
                ' due date falls after the as-on date.
                qry = qry & " and dated >= " & PeriodTo_Date(CDate(ReportFilters(3)), 0, False) & " and dated <= " & PeriodTo_Date(CDate(ReportFilters(4)), 0, False) & "" & " and dated <= " & PeriodTo_Date(CDate(ReportFilters(5)), 0, False) & " and masteropening.duedate > " & PeriodTo_Date(CDate(ReportFilters(5)), 0, False) & ") as unDue,"
                qry = qry & " (select sum(amount) from masteropening as m1 where m1.CurrCode=masteropening.CurrCode and m1.refcode=masteropening.refcode"
                If ReportFilters(11) = "N" Then
                    qry = qry & " and (m1.vchcode in(select m.vchcode from tran1 as m where m.v21=0) or m1.vchcode=0)   "
                End If
                qry = qry & " and dated >= " & PeriodTo_Date(CDate(ReportFilters(3)), 0, False) & " and dated <= " & PeriodTo_Date(CDate(ReportFilters(4)), 0, False) & "" & " and duedate <= " & PeriodTo_Date(CDate(ReportFilters(5)), 0, False) & ") as ovrDue"

                ' These rows only decide which references appear. The subqueries above then read
                ' all rows of each reference, including Adj. Ref. rows.
                qry = qry & " from masteropening     LEFT JOIN tran1 t   ON t.vchcode  =  MasterOpening.VchCode    where method in('new ref.','Append Ref.','Advance') and MasterOpening.amount>0 " & SQLQuery
                If gCurrCompSetting.SalesManBroker = True Then
                    If ReportFilters(8) = "Y" Then

                        qry = qry & " and (saleman1=" & ServiceM.MasterName2Code(CStr(ReportFilters(9)), 19, 0) & " or saleman2=" & ServiceM.MasterName2Code(CStr(ReportFilters(9)), 19, 0) & " or saleman3=" & ServiceM.MasterName2Code(CStr(ReportFilters(9)), 19, 0) & ") "

                    End If
                End If
                ' Restricting to one mastercode and grouping by mastercode at the end gives at
                ' most one row, so the inner loop runs once or not at all for each party.
                qry = qry & " and mastercode =  " & ObjTrans.Fields("Code").Value & "   " & " and MasterOpening.dated >= " & PeriodTo_Date(CDate(ReportFilters(3)), 0, False) & " and MasterOpening.dated <= " & PeriodTo_Date(CDate(ReportFilters(4)), 0, False) & ""
                ' In "Due" mode only references whose own row is due by the as-on date are
                ' included.
                If ReportFilters(6) = "Due" Then
                    qry = qry & " and duedate <= " & PeriodTo_Date(CDate(ReportFilters(5)), 0, False) & " "
                End If
                If ReportFilters(11) = "N" Then
                    qry = qry & " and (MasterOpening.vchcode in (select m.vchcode from tran1 as m where m.v21=0) or MasterOpening.vchcode=0)  "
                End If


                qry = qry & " ) as v0 group by mastercode,refcode,CurrCode ) as v group by mastercode "
                w = 0

                ObjTran = MDL.RunSqlQueryReturn(qry, 1)

                q = 0
                r = 0
                s = 0
                t = 0
                u = 0
                v = 0

                Do While Not ObjTran.EOF
                    ' A row has at most seven filled cells, so clearing slots 0 to 10 wipes
                    ' anything left from the previous party.
                    itmlst(0) = ""
                    itmlst(1) = ""
                    itmlst(2) = ""
                    itmlst(3) = ""
                    itmlst(4) = ""
                    itmlst(5) = ""
                    itmlst(6) = ""
                    itmlst(7) = ""
                    itmlst(8) = ""
                    itmlst(9) = ""
                    itmlst(10) = ""
                    w = 0
                    q = 0
                    r = 0
                    u = 0
                    s = 0
                    t = 0
                    v = 0
                    If IsDBNull(ObjTran.Fields("a1").Value) = False Then q = ObjTran.Fields("a1").Value
                    If IsDBNull(ObjTran.Fields("a2").Value) = False Then r = ObjTran.Fields("a2").Value
                    ' Pending is a1 + a2, so the result depends on the sign stored with the Adj.
                    ' Ref. amounts.
                    u = q + r
                    If IsDBNull(ObjTran.Fields("a3").Value) = False Then s = ObjTran.Fields("a3").Value
                    If IsDBNull(ObjTran.Fields("a4").Value) = False Then t = ObjTran.Fields("a4").Value

                    ' Overdue is a3 + a4 on the same sign rule: the bills due on or before the
                    ' as-on date, less what was adjusted against them by then.
                    v = s + t

                    ' A party whose pending amount is zero adds no row and nothing to the footer
                    ' totals.
                    If u <> 0 Then
                        'Party
                        itmlst(w) = ObjTrans.Fields("name").Value : w = w + 1
                        If ReportFilters(10) = "Y" Then
                            itmlst(w) = ObjTrans.Fields("accgrp").Value : w = w + 1
                        End If


                        'reference amt
                        itmlst(w) = Format_Num(ObjTran.Fields("refAmt").Value, gCompSetting.CurrencyDecimalPlace)

                        ' Each footer slot is indexed by column, so the party and group columns
                        ' are never totalled. A blank slot starts at 0, and the running total is
                        ' kept as a formatted string and re-read with CDbl on each add.
                        If Len(Trim(Throw_Total_Footer(w))) = 0 Then Throw_Total_Footer(w) = CStr(0)
                        Throw_Total_Footer(w) = Format_Num(CDbl(Throw_Total_Footer(w)) + CDbl(ObjTran.Fields("refAmt").Value), gCompSetting.CurrencyDecimalPlace)
                        w = w + 1

                        itmlst(w) = Format_Num(u, gCompSetting.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(w))) = 0 Then Throw_Total_Footer(w) = CStr(0)
                        Throw_Total_Footer(w) = Format_Num(CDbl(Throw_Total_Footer(w)) + u, gCompSetting.CurrencyDecimalPlace)
                        w = w + 1

                        If ReportFilters(7) = "Y" Then

                            ' Overdue is always shown and totalled as a non-negative value: v =
                            ' -500 shows 500 and adds 500.
                            If v < 0 Then
                                itmlst(w) = Format_Num(v * -1, gCompSetting.CurrencyDecimalPlace)
                                If Len(Trim(Throw_Total_Footer(w))) = 0 Then Throw_Total_Footer(w) = CStr(0)
                                Throw_Total_Footer(w) = Format_Num(CDbl(Throw_Total_Footer(w)) + CDbl(v * -1), gCompSetting.CurrencyDecimalPlace)
                                w = w + 1
                            Else
                                itmlst(w) = Format_Num(v, gCompSetting.CurrencyDecimalPlace)
                                If Len(Trim(Throw_Total_Footer(w))) = 0 Then Throw_Total_Footer(w) = CStr(0)
                                Throw_Total_Footer(w) = Format_Num(CDbl(Throw_Total_Footer(w)) + v, gCompSetting.CurrencyDecimalPlace)
                                w = w + 1
                            End If


                        End If

                        If ReportFilters(7) = "Y" Then

                            ' A null undue sum still writes a 0 cell, so w advances and the later
                            ' columns stay aligned with their headers.
                            If IsDBNull(ObjTran.Fields("unDueAmt").Value) = False Then
                                itmlst(w) = Format_Num(ObjTran.Fields("unDueAmt").Value, gCompSetting.CurrencyDecimalPlace)
                                If Len(Trim(Throw_Total_Footer(w))) = 0 Then Throw_Total_Footer(w) = CStr(0)
                                Throw_Total_Footer(w) = Format_Num(CDbl(Throw_Total_Footer(w)) + CDbl(ObjTran.Fields("unDueAmt").Value), gCompSetting.CurrencyDecimalPlace)
                                w = w + 1
                            Else
                                itmlst(w) = Format_Num(0, gCompSetting.CurrencyDecimalPlace)
                                If Len(Trim(Throw_Total_Footer(w))) = 0 Then Throw_Total_Footer(w) = CStr(0)
                                Throw_Total_Footer(w) = Format_Num(CDbl(Throw_Total_Footer(w)) + 0, gCompSetting.CurrencyDecimalPlace)
                                w = w + 1
                            End If

                        End If


                        ' recvchno was built from the party query row, so it is the same for every
                        ' row of that party.
                        If ReportFilters(12) = "Y" Then
                            itmlst(w) = recvchno : w = w + 1
                        End If

                        ' The party's mastercode from the per-party query is passed along with the
                        ' row values.
                        listviewsummaryaddrow(MastList, itmlst, 0, 1, 1, 1, CLng(ObjTran.Fields("mastercode").Value))

                        itm = New ListViewItem(itmlst)
                        ' The tag is a semicolon-separated string: the report name
                        ' "OutstandingBillsReceivable", scope "ONE", this party's name, "ALL",
                        ' then the due mode, from, to and as-on dates from filters 6, 3, 4 and 5.
                        ' Filters 8 and 9 follow later, and the other positions are fixed
                        ' literals, so the order must stay as it is.
                        itm.Tag = "OutstandingBillsReceivable" & ";" & "ONE" & ";" & "" & ";" & ObjTrans.Fields("name").Value & ";" & "ALL" & ";" & ";" & ReportFilters(6) & ";" & ReportFilters(3) & ";" & ReportFilters(4) & ";" & ReportFilters(5) & ";" & "Name" & ";" & "0" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "" & ReportFilters(8) & ";" & ReportFilters(9) & ";" & "N" & ";" & "N" & ";" & "N" & ";"
                        MastList.Items.Add(itm)

                    End If
                    ObjTran.MoveNext()
                Loop

                ' The inner recordset is replaced on the next pass; only the outer recordset is
                ' advanced here.
                ObjTrans.MoveNext()
            Loop

        End If
        MastList.EndUpdate()
        ' At the end the abort flag is raised and the progress bar hidden, the same state the
        ' early exit at the top leaves.
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        System.Windows.Forms.Application.DoEvents()

    End Sub
End Class
