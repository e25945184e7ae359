' Builds the NRGP Summary (Issue) grid: one row per party, item and unit, showing issued quantity
' and amount, delivered quantity and amount, and the balance still open. One SQL statement over
' tran2 and tran1 does all the grouping and summing. The account mode, series and date filters
' from ReportFilters are spliced into that statement as text. The rows are then read in sort
' order, each cell formatted to two decimals and added into Throw_Total_Footer, whose slots line
' up with the list's column indexes. AppGlobals.reportAbort stops the row loop early and is left
' True when the method returns.
Imports ADODB
Imports System.Data.SQLite
Partial Public Class ChallanRepModule
    Public Sub LoadNRGPsummaryIssue(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Const CmpFy As String = CompanyDateTypeAD
        Dim tmpCnt As Long

        ' With the refresh box ticked and a reload pending, nothing is queried: the method only
        ' raises the finished flags and hides the progress bar. On any other call it sets
        ' ReportReload, so the next call made with the box ticked takes this short path.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True : AppGlobals.reportAbort = True : PrgressBar.Visible = False : Application.DoEvents()
        Else : ReportReload = True
        LableHading.Text = "NRGP Summary (Issue)"
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()
        Call clr_Report_Heading(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        ' Column order is fixed: party 0, item 1, unit 2, issued qty 3, amount 4, delivered qty 5,
        ' delivered amount 6, balance 7. The k counter in the row loop and the Throw_Total_Footer
        ' slots use these same indexes, so adding or moving a column means moving the matching k
        ' steps too.
        MastList.Columns.Add("Party Name", 300, HorizontalAlignment.Left)
        MastList.Columns.Add("Item Details", 300, HorizontalAlignment.Left)
        MastList.Columns.Add("Unit", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("Qty. ", 100, HorizontalAlignment.Right)
        MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)

        MastList.Columns.Add(" Delivered Qty. ", 100, HorizontalAlignment.Right)
        MastList.Columns.Add(" Delivered Amt", 100, HorizontalAlignment.Right)

        MastList.Columns.Add("Balance", 100, HorizontalAlignment.Right)
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        Call SaveColumnInDB("NRGPSummaryIssue", MastList)

        Dim ReportFooter(MastList.Columns.Count) As String
        Dim k As Integer = 0
        Dim qsql As String
        ' Each result row groups the trantype 1 lines of tran2 by item (mastercode1), unit (v4)
        ' and party (v80), with qty and amt as the sums of v145 and v151. ReportFilters(6) is
        ' inserted as the master1 column read for the party name, so it must name a column of that
        ' table.
        qsql = "select mastercode1,sum(v145) as qty,sum(v151) as amt,(select " & ReportFilters(6) & " from master1 where code = v80) as pname"
        qsql = qsql & ",(select name from master1 as m where m.code = tran2.mastercode1) as Iname"
        qsql = qsql & ",(select name from master1 as m where m.code=tran2.v4) as unit "


        ' delqty and delamt sum v145 and v151 over tran2 lines for the same party and item with
        ' vchtype 11 and trantype 1, whose voucher has matissrectype 5, inside the same date
        ' range. They match neither the unit nor the account and series filters, so two unit rows
        ' of one item and party show the same delivered figures.
        qsql = qsql & ",(select sum(v145) from tran2 as t  where  t.v80=tran2.v80 and t.mastercode1 = tran2.mastercode1 and t.vchtype = 11 and t.trantype = 1 and t.vchcode in (select vchcode from tran1 where matissrectype = 5) "
        qsql = qsql & " and dated >= " & FormatDateForSqlLite(CDate(ReportFilters(4)), 0, False) & "  and dated <= " & FormatDateForSqlLite(CDate(ReportFilters(5)), 0, False) & " ) as delqty "
        qsql = qsql & ",(select sum(v151) from tran2 as t  where  t.v80=tran2.v80 and t.mastercode1 = tran2.mastercode1 and t.vchtype = 11 and t.trantype = 1 and t.vchcode in (select vchcode from tran1 where matissrectype = 5) "
        qsql = qsql & " and dated >= " & FormatDateForSqlLite(CDate(ReportFilters(4)), 0, False) & "  and dated <= " & FormatDateForSqlLite(CDate(ReportFilters(5)), 0, False) & ") as delamt "
        qsql = qsql & " from tran2 where trantype=1 and vchcode in(select vchcode from tran1 as t where t.matissrectype=5 and t.vchtype = 4)"
        ' Each account mode keeps vchtype 4 vouchers whose v1 is in a list. ONE uses the code for
        ' ReportFilters(2) and GROUP the list from guiReportGrpListStr, with -1 appended so the IN
        ' list is never empty. SELECTED uses the codes in AppGlobals.TempSelectedAccount, and
        ' CATEGORY the masters in mastercategory for that category. ALL repeats only the vchtype 4
        ' condition, and an unknown mode adds nothing.
        If ReportFilters(0) = "ONE" Then : qsql = qsql & " and vchcode in (select vchcode from tran1 where vchtype = 4 and v1 in (" & mastg.MasterName2Code(ReportFilters(2), 2, 0) & ")" : qsql = qsql & ")"
        ElseIf ReportFilters(0) = "ALL" Then
            qsql = qsql & " and vchcode in (select vchcode from tran1 where vchtype = 4 "
            qsql = qsql & ")"
        ElseIf ReportFilters(0) = "GROUP" Then : qsql = qsql & " and vchcode in (select vchcode from tran1 where vchtype = 4 and  v1 in (" & guiReportGrpListStr(ReportFilters(2), False) & "-1)" : qsql = qsql & ")"
        ElseIf ReportFilters(0) = "SELECTED" Then : qsql = qsql & " and vchcode in (select vchcode from tran1 where vchtype = 4 and  v1 in (" & AppGlobals.TempSelectedAccount & ")" : qsql = qsql & ")"
        ElseIf ReportFilters(0) = "CATEGORY" Then : qsql = qsql & " and vchcode in (select vchcode from tran1 where vchtype = 4 and  v1 in (select mastercode from mastercategory where catecode=" & mastg.MasterName2Code(ReportFilters(2), 101, 0) & " )" : qsql = qsql & ")"
        End If
        If ReportFilters(3) = "--All Series--" Then : qsql = qsql & ""
        Else : qsql = qsql & " and seriescode = " & mastg.MasterSeriesName2Code(ReportFilters(3), 4) & "  "
        End If


        ' Both date bounds are inclusive and are the same ones used in the delivered subqueries,
        ' so issued and delivered figures cover one period.
        qsql = qsql & " and dated >= " & FormatDateForSqlLite(CDate(ReportFilters(4)), 0, False) & "  and dated <= " & FormatDateForSqlLite(CDate(ReportFilters(5)), 0, False) & "  "


        qsql = qsql & "   group by  mastercode1  ,v4 , v80 "

        qsql = qsql & "  order by v80 , mastercode1"

        Call clr_Report_Heading(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        If ReportFilters(0) = "ONE" Then : Lbl_Header2.Text = "Account Name : " & ReportFilters(2)
        ElseIf ReportFilters(0) = "ALL" Then : Lbl_Header2.Text = "Account Name   : All"
        ElseIf ReportFilters(0) = "GROUP" Then : Lbl_Header2.Text = "Account Group : " & ReportFilters(1)
        ElseIf ReportFilters(0) = "SELECTED" Then : Lbl_Header2.Text = "Account Name   : Selected"
        ElseIf ReportFilters(0) = "CATEGORY" Then : Lbl_Header2.Text = "Account Category : " & ReportFilters(2)
        End If : Lbl_Header4.Text = "Series Name : " & ReportFilters(3)
        If AppGlobals.Comp_CompanyDateType = CmpFy Then : Lbl_Header5.Text = "From : " & FormatDateWRTComp(ReportFilters(4)) & " To : " & FormatDateWRTComp(ReportFilters(5))
        Else : Lbl_Header5.Text = "From : " & Format(CDate(ReportFilters(4)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(5)), "dd-MM-yyyy")
        End If
        Dim bal As Double = 0
        Dim qty As Double : Dim delQty As Double
        Dim RecsMast As New ADODB.Recordset : RecsMast = QueryExecutor.RunSqlQueryReturn(qsql, 1)
        Dim lst As ListViewItem
        tmpCnt = 1
        Do While Not RecsMast.EOF
            ' Rows are filled only while AppGlobals.reportAbort is False; because this method
            ' leaves it True, it has to be cleared before the next run or the list stays empty.
            If AppGlobals.reportAbort = True Then : Exit Do : End If
            ' Percent done from the row position, e.g. row 3 of 12 gives 3 / 12 * 100 = 25.
            PrgressBar.Value = (tmpCnt / RecsMast.RecordCount) * 100 : tmpCnt = tmpCnt + 1
            ' Every cell is blanked first so a null field leaves an empty cell instead of the
            ' previous row's value.
            For m As Object = 0 To MastList.Columns.Count - 1 : ReportFooter(m) = "" : Next
            k = 0
            qty = 0 : delQty = 0
            ReportFooter(k) = RecsMast.fields("pname").VALUE
            k = k + 1
            ReportFooter(k) = RecsMast.fields("Iname").VALUE
            k = k + 1
            ReportFooter(k) = RecsMast.fields("unit").VALUE
            k = k + 1

            ' A null quantity leaves the cell blank and qty at 0. A negative sum is shown and
            ' totalled as positive: -10 shows 10.00 and adds 10 to the column total. An empty
            ' total slot is first set to 0 so CDbl can read it.
            If Not IsDBNull(RecsMast.Fields("qty").Value) Then
                If RecsMast.Fields("qty").Value < 0 Then : ReportFooter(k) = myFormatNumeric(RecsMast.Fields("qty").Value * -1, 2) : If Len(Trim(Throw_Total_Footer(k))) = 0 Then : Throw_Total_Footer(k) = 0 : End If : Throw_Total_Footer(k) = myFormatNumeric(CDbl(Throw_Total_Footer(k)) + CDbl(RecsMast.Fields("qty").Value * -1), 2) : qty = RecsMast.Fields("qty").Value * -1
                Else : ReportFooter(k) = myFormatNumeric(RecsMast.Fields("qty").Value, 2) : If Len(Trim(Throw_Total_Footer(k))) = 0 Then : Throw_Total_Footer(k) = 0 : End If : Throw_Total_Footer(k) = myFormatNumeric(CDbl(Throw_Total_Footer(k)) + CDbl(RecsMast.Fields("qty").Value), 2) : qty = RecsMast.Fields("qty").Value
                End If
            End If : k = k + 1
            If Not IsDBNull(RecsMast.Fields("amt").Value) Then : ReportFooter(k) = myFormatNumeric(RecsMast.Fields("amt").Value, 2) : If Len(Trim(Throw_Total_Footer(k))) = 0 Then : Throw_Total_Footer(k) = 0 : End If : Throw_Total_Footer(k) = myFormatNumeric(CDbl(Throw_Total_Footer(k)) + CDbl(RecsMast.Fields("amt").Value), 2)
            End If : k = k + 1

            ' Delivered quantity follows the same null and sign rules, and its positive value goes
            ' to delQty for the balance.
            If Not IsDBNull(RecsMast.Fields("delqty").Value) Then
                If RecsMast.Fields("delqty").Value < 0 Then : ReportFooter(k) = myFormatNumeric(RecsMast.Fields("delqty").Value * -1, 2) : If Len(Trim(Throw_Total_Footer(k))) = 0 Then : Throw_Total_Footer(k) = 0 : End If : Throw_Total_Footer(k) = myFormatNumeric(CDbl(Throw_Total_Footer(k)) + CDbl(RecsMast.Fields("delqty").Value * -1), 2) : delQty = RecsMast.Fields("delqty").Value * -1
                Else : ReportFooter(k) = myFormatNumeric(RecsMast.Fields("delqty").Value, 2) : If Len(Trim(Throw_Total_Footer(k))) = 0 Then : Throw_Total_Footer(k) = 0 : End If : Throw_Total_Footer(k) = myFormatNumeric(CDbl(Throw_Total_Footer(k)) + CDbl(RecsMast.Fields("delqty").Value), 2) : delQty = RecsMast.Fields("delqty").Value
                End If
            End If : k = k + 1
            If Not IsDBNull(RecsMast.Fields("delamt").Value) Then : ReportFooter(k) = myFormatNumeric(RecsMast.Fields("delamt").Value, 2) : If Len(Trim(Throw_Total_Footer(k))) = 0 Then : Throw_Total_Footer(k) = 0 : End If : Throw_Total_Footer(k) = myFormatNumeric(CDbl(Throw_Total_Footer(k)) + CDbl(RecsMast.Fields("delamt").Value), 2)
            End If : k = k + 1
            ' Balance uses the two positive quantities: issued 10 and delivered 4 give 6.00, and
            ' with nothing delivered it equals the issued quantity. The balance is not added to
            ' the footer totals.
            bal = myFormatNumeric(qty - delQty, 2)
            ReportFooter(k) = myFormatNumeric(bal, 2)
            k = k + 1
            lst = New ListViewItem(ReportFooter)
            ' Tag holds 4, item name, party name, series, from date, to date and the name column,
            ' joined by semicolons.
            lst.Tag = "4;" & RecsMast.Fields("Iname").Value & ";" & RecsMast.Fields("pname").Value & ";" & ReportFilters(3) & ";" & ReportFilters(4) & ";" & ReportFilters(5) & ";" & ReportFilters(6)
            MastList.Items.Add(lst)

            RecsMast.MoveNext()
        Loop
        RecsMast.Close()
        End If

        AppGlobals.reportAbort = True : AppGlobals.tmpentercnt = True : PrgressBar.Visible = False : Application.DoEvents()
    End Sub
End Class
