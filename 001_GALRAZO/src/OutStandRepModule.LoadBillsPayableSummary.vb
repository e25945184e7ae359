' Builds a bills-payable summary in a ListView, with one row per party showing reference amount
' and pending amount, and optionally account group, overdue and undue amounts. Column totals are
' kept in Throw_Total_Footer. The method clears the list and footer, then sets the columns and
' header labels from ReportFilters. It composes one nested SQL query over masteropening, runs it
' through AppGlobals.RunSqlQueryReturn and turns each record into a list row.
' AppGlobals.reportAbort is checked on every record to stop the loop, and it is set True together
' with AppGlobals.tmpentercnt on both exit paths.
Option Strict Off
Option Explicit On

Imports System.Data.SqlClient
Imports VB = Microsoft.VisualBasic
Imports System.Drawing.Printing
Partial Public Class OutStandRepModule

    Public Sub LoadBillsPayableSummary(ByRef LableHading As System.Windows.Forms.Label, ByRef PrgressBar As System.Windows.Forms.ProgressBar, ByRef MastList As System.Windows.Forms.ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As System.Windows.Forms.Label, ByRef Lbl_Header3 As System.Windows.Forms.Label, ByRef Lbl_Header4 As System.Windows.Forms.Label, ByRef Lbl_Header5 As System.Windows.Forms.Label, ByRef Lbl_Footer1 As System.Windows.Forms.Label, ByRef Lbl_Footer2 As System.Windows.Forms.Label, ByRef Lbl_Footer3 As System.Windows.Forms.Label, ByRef Lbl_Footer4 As System.Windows.Forms.Label, ByRef SelectedMaster() As String, ByRef RefreshReport As System.Windows.Forms.CheckBox, ByRef ReportReload As Boolean)
        Dim ix As Long

        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            System.Windows.Forms.Application.DoEvents()
            Exit Sub
        End If

        ReportReload = True

        LableHading.Text = "Bills Payable Summary "

        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()

        Call ClearFooterDetail(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        Dim Tmp_Series_Str As String
        Tmp_Series_Str = ""
        If AppGlobals.ReportBranchName <> "ALL" Then
            If AppGlobals.ReportBranchGroup = "ONE" Then
                Tmp_Series_Str = Tmp_Series_Str & " and seriescode in (" & Report_Series_Str(AppGlobals.ReportBranchName, False) & " ) "
            ElseIf AppGlobals.ReportBranchGroup = "GROUP" Then
                Tmp_Series_Str = Tmp_Series_Str & " and seriescode in (" & Report_Series_Str(AppGlobals.ReportBranchName, True) & " ) "
            End If
        End If

        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()
        Call ClearFooterDetail(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        ' The column order must match the order in which the loop fills arr_tmpSubItem. With
        ' filters 10 and 7 both set to Y, the indexes are Party 0, Account Group 1, Reference 2,
        ' Pending 3, Over Due 4 and Undue 5. With both set to N, only indexes 0 to 2 are used.
        MastList.Columns.Add("Party", 300, HorizontalAlignment.Left)
        If ReportFilters(10) = "Y" Then
            MastList.Columns.Add("Account Group", 130, HorizontalAlignment.Left)
        End If
        MastList.Columns.Add("Reference Amt.", 150, HorizontalAlignment.Right)
        MastList.Columns.Add("Pending Amt.", 150, HorizontalAlignment.Right)
        If ReportFilters(7) = "Y" Then
            MastList.Columns.Add("Over Due Amt.", 150, HorizontalAlignment.Right)
        End If
        If ReportFilters(7) = "Y" Then
            MastList.Columns.Add("Undue  Amt.", 150, HorizontalAlignment.Right)
        End If
        SetViewAndFilter(MastList)

        ' The SELECTED scope has no header branch, so Lbl_Header2 keeps whatever ClearFooterDetail
        ' left in it.
        If ReportFilters(0) = "ALL" Then
            Lbl_Header2.Text = "All Accounts"
        ElseIf ReportFilters(0) = "GROUP" Then
            Lbl_Header2.Text = "Group Name : " & ReportFilters(1)
        ElseIf ReportFilters(0) = "ONE" Then
            Lbl_Header2.Text = "Account Name : " & ReportFilters(2)
        ElseIf ReportFilters(0) = "CATEGORY" Then
            Lbl_Header2.Text = "Category Name : " & ReportFilters(2)
        End If

        ' ReportFilters(5) is the as-on date, and ReportFilters(3) and (4) are the period bounds.
        ' They are shown through BsDate or as dd-MM-yyyy, depending on the company date type.
        If AppGlobals.Comp_CompanyDateType = BSDateWord Then
            Lbl_Header5.Text = "Report Date As On : " & BsDate(CDate(ReportFilters(5)))
        Else
            Lbl_Header5.Text = "Report Date As On : " & VB.Format(CType(ReportFilters(5), Date), "dd-MM-yyyy")
        End If

        If AppGlobals.Comp_CompanyDateType = BSDateWord Then
            Lbl_Header4.Text = "From : " & BsDate(CDate(ReportFilters(3))) & " To : " & BsDate(CDate(ReportFilters(4)))
        Else
            Lbl_Header4.Text = "From : " & VB.Format(CType(ReportFilters(3), Date), "dd-MM-yyyy") & " To : " & VB.Format(CType(ReportFilters(4), Date), "dd-MM-yyyy")
        End If


        MastList.BeginUpdate()

        ' Each record resets only indexes 0 to 10, which covers the at most six columns this
        ' report fills.
        Dim arr_tmpSubItem(30) As String
        Dim Itemx As ListViewItem

        Dim sqlstr As String
        ' The outer query sums the per-reference figures of the derived table into one line per
        ' mastercode. Payable amounts are stored negative, so they are multiplied by -1 for
        ' display.
        sqlstr = " Select mastercode,pname,accgrp,sum(amount) as refAmt,sum(amt1) as a1,sum(amt2) as a2,sum(amt3) as a3,sum(amt4) as a4,sum(pending) as pendAmt,sum(unDue) as unDueAmt,sum(ovrDue) as ovrDueAmt from "
        ' The middle derived table collapses detail rows to one row per party, reference and
        ' currency. The amounts are summed, but each correlated figure is taken with MAX. The
        ' figures amt1 to unDue correlate only on refcode, so every detail row of one reference
        ' carries the same value, and MAX keeps it once instead of multiplying it by the row
        ' count.
        sqlstr = sqlstr & " (select mastercode,pname,accgrp,refcode,CurrCode,sum(amount) as amount,max(amt1) as amt1,max(amt2) as amt2,max(amt3) as amt3,max(amt4) as amt4,max(pending) as pending,max(unDue) as unDue,max(ovrDue) as ovrDue from "
        sqlstr = sqlstr & " (select mastercode,refcode,CurrCode,vchcode,vchtype,refno,dated,duedate,amount,orginalbillamt,"
        sqlstr = sqlstr & " (select Name from master1 where code=masteropening.mastercode) as pname,"
        sqlstr = sqlstr & " (select name from master1 as m where m.code in (select parentgrp from master1 where code=masteropening.mastercode)) as accgrp,"
        ' amt1 sums the reference's bill entries dated on or before the as-on date, and amt2 sums
        ' its adjustments up to that date. The loop adds them as a1 + a2 to get the amount
        ' outstanding at the as-on date.
        sqlstr = sqlstr & " (select sum(amount) from masteropening as m1 where m1.refcode=masteropening.refcode and m1.method in('new ref.','Append Ref.','Advance')"
        sqlstr = sqlstr & " and dated <= " & FormatedDate(CDate(ReportFilters(5)), 0, False) & ") as amt1,"
        sqlstr = sqlstr & " (select sum(amount) from masteropening as m1 where m1.refcode=masteropening.refcode and m1.method in('Adj. Ref.') "
        sqlstr = sqlstr & " and dated <= " & FormatedDate(CDate(ReportFilters(5)), 0, False) & ") as amt2,"
        ' amt3 counts bill entries already due by the as-on date. amt4 counts adjustments dated by
        ' the as-on date, but only when the current row's own due date has passed. Their sum, a3 +
        ' a4, is what the loop shows as the overdue amount.
        sqlstr = sqlstr & " (select sum(amount) from masteropening as m1 where m1.refcode=masteropening.refcode and m1.method in('new ref.','Append Ref.','Advance')"
        sqlstr = sqlstr & " and duedate <= " & FormatedDate(CDate(ReportFilters(5)), 0, False) & ") as amt3,"
        sqlstr = sqlstr & " (select sum(amount) from masteropening as m1 where m1.refcode=masteropening.refcode and m1.method in('Adj. Ref.') "
        sqlstr = sqlstr & " and dated <= " & FormatedDate(CDate(ReportFilters(5)), 0, False) & " and masteropening.duedate <= " & FormatedDate(CDate(ReportFilters(5)), 0, False) & ") as amt4,"

        ' pending sums every entry of the reference, of any method, dated inside the From–To
        ' period. When filter 11 is N, only entries whose voucher has v21 = 0, or entries with no
        ' voucher (vchcode 0), are counted.
        sqlstr = sqlstr & " (select sum(amount) from masteropening as m1 where m1.refcode=masteropening.refcode"
        If ReportFilters(11) = "N" Then
            sqlstr = sqlstr & " and (m1.vchcode in(select m.vchcode from tran1 as m where m.v21=0) or m1.vchcode=0)   "
        End If
        sqlstr = sqlstr & " and dated >= " & FormatedDate(CDate(ReportFilters(3)), 0, False)
        sqlstr = sqlstr & " and dated <= " & FormatedDate(CDate(ReportFilters(4)), 0, False) & " ) as pending,  "

        ' unDue uses the same period and voucher conditions as pending, but only for rows dated by
        ' the as-on date whose own due date is still after it.
        sqlstr = sqlstr & " (select sum(amount) from masteropening as m1 where m1.refcode=masteropening.refcode"
        If ReportFilters(11) = "N" Then
            sqlstr = sqlstr & " and (m1.vchcode in(select m.vchcode from tran1 as m where m.v21=0) or m1.vchcode=0) "
        End If
        sqlstr = sqlstr & " and dated >= " & FormatedDate(CDate(ReportFilters(3)), 0, False)
        sqlstr = sqlstr & " and dated <= " & FormatedDate(CDate(ReportFilters(4)), 0, False)
        sqlstr = sqlstr & " and dated <= " & FormatedDate(CDate(ReportFilters(5)), 0, False) & " and masteropening.duedate > " & FormatedDate(CDate(ReportFilters(5)), 0, False) & ") as unDue,"

        ' ovrDue is the only subquery that also matches refno, mastercode and currency, and the
        ' only one that carries the branch series restriction.
        sqlstr = sqlstr & " (select sum(amount) from masteropening as m1 where m1.refno=masteropening.refno and m1.mastercode=masteropening.mastercode"
        sqlstr = sqlstr & " and m1.CurrCode=masteropening.CurrCode and m1.refcode=masteropening.refcode"
        If ReportFilters(11) = "N" Then
            sqlstr = sqlstr & " and (m1.vchcode in(select m.vchcode from tran1 as m where m.v21=0 " & Tmp_Series_Str & ") or m1.vchcode=0)   "
        End If
        sqlstr = sqlstr & " and dated >= " & FormatedDate(CDate(ReportFilters(3)), 0, False)
        sqlstr = sqlstr & " and dated <= " & FormatedDate(CDate(ReportFilters(4)), 0, False)
        sqlstr = sqlstr & " and duedate <= " & FormatedDate(CDate(ReportFilters(5)), 0, False) & ") as ovrDue"
        sqlstr = sqlstr & " from masteropening where method in('new ref.','Append Ref.','Advance') and amount<0 "
        ' The salesman filter needs both the setting and filter 8 set to Y. The name in filter 9
        ' is converted to a code with MasterName2Code(…, 19, 0), and that code is tested against
        ' all three salesman columns.
        If objSetting.SalesManBroker Then
            If ReportFilters(8) = "Y" Then
                sqlstr = sqlstr & " and (saleman1=" & MasterData.MasterName2Code(ReportFilters(9), 19, 0) & " or saleman2=" & MasterData.MasterName2Code(ReportFilters(9), 19, 0) & " or saleman3=" & MasterData.MasterName2Code(ReportFilters(9), 19, 0) & ") "
            End If
        End If
        ' Filter 0 sets the account scope. For GROUP, -1 is appended after the list returned by
        ' GetAllGroups. For ONE, the name or alias is matched with single quotes doubled. For
        ' SELECTED, AppGlobals.TempSelectedAccount is inserted as it stands. For CATEGORY, the
        ' code from MasterName2Code(…, 101, 0) is used.
        If ReportFilters(0) = "ALL" Then
            sqlstr = sqlstr & ""
        ElseIf ReportFilters(0) = "GROUP" Then
            sqlstr = sqlstr & " and mastercode in (select code from master1 where mastertype=2 and parentgrp in (" & GetAllGroups(CStr(ReportFilters(1)), False) & "-1))   "
        ElseIf ReportFilters(0) = "ONE" Then
            sqlstr = sqlstr & " and mastercode in (select code from master1 where  mastertype=2  and (name='" & Replace(CStr(ReportFilters(2)), "'", "''") & "' or alias='" & Replace(CStr(ReportFilters(2)), "'", "''") & "') )   "
        ElseIf ReportFilters(0) = "SELECTED" Then
            sqlstr = sqlstr & " and mastercode in (" & AppGlobals.TempSelectedAccount & ")   "
        ElseIf ReportFilters(0) = "CATEGORY" Then
            sqlstr = sqlstr & " and mastercode in(select mastercode from mastercategory where catecode in (" & MasterData.MasterName2Code(ReportFilters(2), 101, 0) & "))   "

        End If
        sqlstr = sqlstr & " and dated >= " & FormatedDate(CDate(ReportFilters(3)), 0, False)
        sqlstr = sqlstr & " and dated <= " & FormatedDate(CDate(ReportFilters(4)), 0, False)
        ' In Due mode, only bill entries already due by the as-on date are kept, so references not
        ' yet due do not reach the summary at all.
        If ReportFilters(6) = "Due" Then
            sqlstr = sqlstr & " and duedate <= " & FormatedDate(CDate(ReportFilters(5)), 0, False) & " "
        End If
        If ReportFilters(11) = "N" Then
            sqlstr = sqlstr & " and (vchcode in (select m.vchcode from tran1 as m where m.v21=0) or vchcode=0)  "
        End If
        ' The two GROUP BY clauses close the derived tables v0 and v in this order: first per
        ' reference and currency, then per party and account group.
        sqlstr = sqlstr & " ) as v0 group by mastercode,pname,accgrp,refcode,CurrCode ) as v group by mastercode,pname,accgrp "
        Dim clmncnt As Integer
        clmncnt = 0
        Dim mrs As New ADODB.Recordset
        mrs = AppGlobals.RunSqlQueryReturn(sqlstr, 1)

        ix = 1
        Dim a1 As Double
        Dim a2 As Double
        Dim a3 As Double
        Dim a4 As Double
        Dim sumA34 As Double
        Dim sumA12 As Double
        a1 = 0 : a2 = 0 : a3 = 0 : a4 = 0 : sumA12 = 0 : sumA34 = 0
        While Not mrs.EOF

            If AppGlobals.reportAbort = True Then
                Exit While
            End If


            ' The progress value is computed from ix, which starts at 1. With four records the bar
            ' reads 25, 50, 75 and 100.
            PrgressBar.Value = CInt((ix / mrs.RecordCount) * 100)
            ix = ix + 1
            arr_tmpSubItem(0) = ""
            arr_tmpSubItem(1) = ""
            arr_tmpSubItem(2) = ""
            arr_tmpSubItem(3) = ""
            arr_tmpSubItem(4) = ""
            arr_tmpSubItem(5) = ""
            arr_tmpSubItem(6) = ""
            arr_tmpSubItem(7) = ""
            arr_tmpSubItem(8) = ""
            arr_tmpSubItem(9) = ""
            arr_tmpSubItem(10) = ""
            clmncnt = 0
            ' The figures are reset on every record so that a NULL field counts as zero instead of
            ' carrying over the previous party's value.
            a1 = 0 : a2 = 0 : sumA12 = 0 : a3 = 0 : a4 = 0 : sumA34 = 0
            If Not IsDBNull(mrs.Fields("a1").Value) Then
                a1 = mrs.Fields("a1").Value
            End If
            If Not IsDBNull(mrs.Fields("a2").Value) Then
                a2 = mrs.Fields("a2").Value
            End If
            sumA12 = a1 + a2
            If Not IsDBNull(mrs.Fields("a3").Value) Then
                a3 = mrs.Fields("a3").Value
            End If
            If Not IsDBNull(mrs.Fields("a4").Value) Then
                a4 = mrs.Fields("a4").Value
            End If
            sumA34 = a3 + a4

            If sumA12 <> 0 Then
                arr_tmpSubItem(clmncnt) = mrs.Fields("pname").Value

                clmncnt = clmncnt + 1
                If ReportFilters(10) = "Y" Then
                    arr_tmpSubItem(clmncnt) = mrs.Fields("accgrp").Value
                    clmncnt = clmncnt + 1
                End If

                ' Payable figures are negative in the data and are flipped for display; for
                ' example, a refAmt of -1500 shows as 1500. The footer total uses the same index
                ' as the column, and an empty footer cell is first seeded with 0 so that CDbl does
                ' not fail.
                arr_tmpSubItem(clmncnt) = GetNewAmount(CDbl(mrs.Fields("refAmt").Value * -1), DefaultInfoSettings.CurrencyDecimalPlace)
                If Len(Trim(Throw_Total_Footer(clmncnt))) = 0 Then Throw_Total_Footer(clmncnt) = 0
                Throw_Total_Footer(clmncnt) = GetNewAmount(CDbl(Throw_Total_Footer(clmncnt)) + CDbl(mrs.Fields("refAmt").Value * -1), DefaultInfoSettings.CurrencyDecimalPlace)
                clmncnt = clmncnt + 1

                ' The Pending Amt. column shows a1 + a2, not the pendAmt field selected by the
                ' query. For example, a1 = -2000 and a2 = 500 display as 1500.
                arr_tmpSubItem(clmncnt) = GetNewAmount(sumA12 * -1, DefaultInfoSettings.CurrencyDecimalPlace)
                If Len(Trim(Throw_Total_Footer(clmncnt))) = 0 Then Throw_Total_Footer(clmncnt) = 0
                Throw_Total_Footer(clmncnt) = GetNewAmount(CDbl(Throw_Total_Footer(clmncnt)) + CDbl(sumA12 * -1), DefaultInfoSettings.CurrencyDecimalPlace)
                clmncnt = clmncnt + 1
                ' The overdue figure is made non-negative before display; for example, -800
                ' becomes 800.
                If sumA34 < 0 Then
                    sumA34 = sumA34 * -1
                Else
                    sumA34 = sumA34
                End If


                If ReportFilters(7) = "Y" Then
                    If sumA34 < 0 Then
                        arr_tmpSubItem(clmncnt) = GetNewAmount(sumA34 * -1, DefaultInfoSettings.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(clmncnt))) = 0 Then Throw_Total_Footer(clmncnt) = 0
                        Throw_Total_Footer(clmncnt) = GetNewAmount(CDbl(Throw_Total_Footer(clmncnt)) + CDbl(sumA34 * -1), DefaultInfoSettings.CurrencyDecimalPlace)
                        clmncnt = clmncnt + 1
                    Else
                        arr_tmpSubItem(clmncnt) = GetNewAmount(sumA34, DefaultInfoSettings.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(clmncnt))) = 0 Then Throw_Total_Footer(clmncnt) = 0
                        Throw_Total_Footer(clmncnt) = GetNewAmount(CDbl(Throw_Total_Footer(clmncnt)) + CDbl(sumA34), DefaultInfoSettings.CurrencyDecimalPlace)
                        clmncnt = clmncnt + 1
                    End If
                End If


                ' A NULL undue amount still writes a formatted zero and advances clmncnt, so the
                ' column stays in place in the row and in the footer totals.
                If ReportFilters(7) = "Y" Then
                    If Not IsDBNull(mrs.Fields("unDueAmt").Value) Then
                        arr_tmpSubItem(clmncnt) = GetNewAmount(CDbl(mrs.Fields("unDueAmt").Value * -1), DefaultInfoSettings.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(clmncnt))) = 0 Then Throw_Total_Footer(clmncnt) = 0
                        Throw_Total_Footer(clmncnt) = GetNewAmount(CDbl(Throw_Total_Footer(clmncnt)) + CDbl(mrs.Fields("unDueAmt").Value * -1), DefaultInfoSettings.CurrencyDecimalPlace)
                        clmncnt = clmncnt + 1
                    Else
                        arr_tmpSubItem(clmncnt) = GetNewAmount(0, DefaultInfoSettings.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(clmncnt))) = 0 Then Throw_Total_Footer(clmncnt) = 0
                        Throw_Total_Footer(clmncnt) = GetNewAmount(CDbl(Throw_Total_Footer(clmncnt)) + 0, DefaultInfoSettings.CurrencyDecimalPlace)
                        clmncnt = clmncnt + 1
                    End If
                End If

                AddColorItems(MastList, arr_tmpSubItem, 0, 1, 1, 1, mrs.Fields("masterCode").Value)
                Itemx = New ListViewItem(arr_tmpSubItem)
                ' The tag joins, in a fixed semicolon order, the report name, ONE, the party name
                ' and this report's due mode, period, as-on date and salesman filter, along with
                ' constant flags. Any code that splits this string depends on the field positions.
                Itemx.Tag = "OutstandingBillsPayable;" & "ONE;;" & mrs.Fields("pname").Value & ";" & "ALL;" & ";" & ReportFilters(6) & ";" & ReportFilters(3) & ";" & ReportFilters(4) & ";" & ReportFilters(5) & ";" & "Name;" & "0;" & "N;" & "N;" & "N;" & "N;" & "N;" & "N;" & "N;" & "" & ReportFilters(8) & ";" & "" & ReportFilters(9) & ";" & "N;" & "N;" & "N;"
                MastList.Items.Add(Itemx)
            End If
            mrs.MoveNext()

        End While
        MastList.EndUpdate()

        MastList.View = System.Windows.Forms.View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        LoadListColWidth("BillsPayableSummary", MastList)
        ' The same flags are set here as in the early exit at the top, so a completed load leaves
        ' AppGlobals in the same state as a skipped one.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        System.Windows.Forms.Application.DoEvents()

    End Sub
End Class
