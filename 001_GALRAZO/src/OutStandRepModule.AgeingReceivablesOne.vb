' Builds an ageing report of receivables for one account into a ListView. It reads the open debit
' references from masteropening, filtered by branch, date range and optionally due date. Each
' reference still carrying a pending balance is placed in one ageing slab by its age in days. Slab
' count and bounds come from AppGlobals. Row cells and the footer total array share the same
' column indexes: 0-5 are fixed, and 6 onward are the slabs plus one overflow column.
Imports ADODB

Partial Public Class OutStandRepModule
    

    ''' <summary>
    ''' Ageing Reports
    ''' </summary>

#Region "AgeingReceivables1"
    ''' <summary>
    ''' Fills MastList, the header labels and the footer totals in place; every argument is ByRef.
    ''' ReportFilters is read by index: 2 is the account name, 3 is the ageing basis ("B" or
    ''' otherwise, with "D" also adding a due-date filter), 4 and 5 are the from/to dates, and 6 is
    ''' the as-on date that ages are measured against.
    ''' </summary>
    Public Sub AgeingReceivablesOne(ByRef LableHading As System.Windows.Forms.Label, ByRef PrgressBar As System.Windows.Forms.ProgressBar, ByRef MastList As System.Windows.Forms.ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As System.Windows.Forms.Label, ByRef Lbl_Header3 As System.Windows.Forms.Label, ByRef Lbl_Header4 As System.Windows.Forms.Label, ByRef Lbl_Header5 As System.Windows.Forms.Label, ByRef Lbl_Footer1 As System.Windows.Forms.Label, ByRef Lbl_Footer2 As System.Windows.Forms.Label, ByRef Lbl_Footer3 As System.Windows.Forms.Label, ByRef Lbl_Footer4 As System.Windows.Forms.Label, ByRef SelectedMaster() As String, ByRef RefreshReport As System.Windows.Forms.CheckBox, ByRef ReportReload As Boolean)
        Dim tmpentercnt As Long
        ' Dates are shown through BS_Date when the company date type equals this constant, and as
        ' dd-MM-yyyy otherwise; the same test is repeated for headers and row cells.
        Const BSDate As String = CompanyDateTypeAD
        ' A refresh request arriving while ReportReload is already True sets the global flags,
        ' hides the progress bar and returns without rebuilding. Otherwise the flag is set, so the
        ' next refreshed call will take this early exit.
        If (RefreshReport.Checked = True And ReportReload = True) Then
            AppGlobals.tmpentercnt = True : AppGlobals.reportAbort = True : PrgressBar.Visible = False : Application.DoEvents() : Exit Sub
        Else
            ReportReload = True
        End If

        LableHading.Text = "Ageing (Receivables)"

        ' Columns are cleared as well as items because the number of ageing columns depends on
        ' NoOfSlab and must be rebuilt on each run.
        MastList.Items.Clear() : MastList.Columns.Clear() : MastList.Refresh()
        InitializeLblfrm(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        ' Stays empty when the branch is "ALL" or the group is neither "ONE" nor "GROUP", so no
        ' series filter is applied in those cases. The second Branch2Codes argument is False for a
        ' single branch and True for a branch group.
        Dim LocationStr As String = ""
        If AppGlobals.ReportBranchName <> "ALL" Then
            If AppGlobals.ReportBranchGroup = "ONE" Then
                LocationStr = LocationStr + " and seriescode in (" & Branch2Codes(AppGlobals.ReportBranchName, False) & " ) "
            ElseIf AppGlobals.ReportBranchGroup = "GROUP" Then
                LocationStr = LocationStr + " and seriescode in (" & Branch2Codes(AppGlobals.ReportBranchName, True) & " ) "
            End If
        End If

        ' GrpStr1 holds the cell texts for one row, and its indexes match the ListView columns and
        ' Throw_Total_Footer. DayDiff is the row's age in days.
        Dim GrpStr1(15) As String : Dim LvItem As ListViewItem : Dim DayDiff As Object
        ' Slab bounds are stored in pairs: slab n starts at clmstx(2n-2) and ends at clmstx(2n-1),
        ' so slab 3 uses clmstx(4) and clmstx(5).
        Dim clmstx(10) As Object
        MastList.Columns.Add("Ref. No.", 150, HorizontalAlignment.Left)
        MastList.Columns.Add("Type", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("Due Date", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("Total Amt.", 120, HorizontalAlignment.Right)
        MastList.Columns.Add("Pending Amt", 120, HorizontalAlignment.Right)
        clmstx(0) = AppGlobals.StartSlab1
        clmstx(1) = AppGlobals.EndSlab1
        clmstx(2) = AppGlobals.StartSlab2
        clmstx(3) = AppGlobals.EndSlab2
        clmstx(4) = AppGlobals.StartSlab3
        clmstx(5) = AppGlobals.EndSlab3
        clmstx(6) = AppGlobals.StartSlab4
        clmstx(7) = AppGlobals.EndSlab4
        clmstx(8) = AppGlobals.StartSlab5
        clmstx(9) = AppGlobals.EndSlab5
        ' Adds NoOfSlab range columns and then one open-ended column starting at the last slab's
        ' end + 1. With 2 slabs of 0-30 and 31-60, this gives "(0-30) Days", "(31-60) Days" and
        ' "(>= 61) Days" at indexes 6, 7 and 8. A NoOfSlab outside 1-5 adds no ageing columns.
        If AppGlobals.NoOfSlab = 1 Then
            MastList.Columns.Add("(" & AppGlobals.StartSlab1 & "-" & AppGlobals.EndSlab1 & ") Days", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("(>= " & AppGlobals.EndSlab1 + 1 & ") Days", 100, HorizontalAlignment.Right)
        ElseIf AppGlobals.NoOfSlab = 2 Then
            MastList.Columns.Add("(" & AppGlobals.StartSlab1 & "-" & AppGlobals.EndSlab1 & ") Days", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("(" & AppGlobals.StartSlab2 & "-" & AppGlobals.EndSlab2 & ") Days", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("(>= " & AppGlobals.EndSlab2 + 1 & ") Days", 100, HorizontalAlignment.Right)
        ElseIf AppGlobals.NoOfSlab = 3 Then
            MastList.Columns.Add("(" & AppGlobals.StartSlab1 & "-" & AppGlobals.EndSlab1 & ") Days", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("(" & AppGlobals.StartSlab2 & "-" & AppGlobals.EndSlab2 & ") Days", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("(" & AppGlobals.StartSlab3 & "-" & AppGlobals.EndSlab3 & ") Days", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("(>= " & AppGlobals.EndSlab3 + 1 & ") Days", 100, HorizontalAlignment.Right)
        ElseIf AppGlobals.NoOfSlab = 4 Then
            MastList.Columns.Add("(" & AppGlobals.StartSlab1 & "-" & AppGlobals.EndSlab1 & ") Days", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("(" & AppGlobals.StartSlab2 & "-" & AppGlobals.EndSlab2 & ") Days", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("(" & AppGlobals.StartSlab3 & "-" & AppGlobals.EndSlab3 & ") Days", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("(" & AppGlobals.StartSlab4 & "-" & AppGlobals.EndSlab4 & ") Days", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("(>= " & AppGlobals.EndSlab4 + 1 & ") Days", 100, HorizontalAlignment.Right)
        ElseIf AppGlobals.NoOfSlab = 5 Then
            MastList.Columns.Add("(" & AppGlobals.StartSlab1 & "-" & AppGlobals.EndSlab1 & ") Days", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("(" & AppGlobals.StartSlab2 & "-" & AppGlobals.EndSlab2 & ") Days", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("(" & AppGlobals.StartSlab3 & "-" & AppGlobals.EndSlab3 & ") Days", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("(" & AppGlobals.StartSlab4 & "-" & AppGlobals.EndSlab4 & ") Days", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("(" & AppGlobals.StartSlab5 & "-" & AppGlobals.EndSlab5 & ") Days", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("(>= " & AppGlobals.EndSlab5 + 1 & ") Days", 100, HorizontalAlignment.Right)
        End If
        Lbl_Header2.Text = "AccountName : " & ReportFilters(2)
        If AppGlobals.Comp_CompanyDateType = BSDate Then
            Lbl_Header3.Text = "From : " & BS_Date(CDate(ReportFilters(4))) & " To : " & BS_Date(CDate(ReportFilters(5)))
        Else
            Lbl_Header3.Text = "From : " & Format(CDate(ReportFilters(4)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(5)), "dd-MM-yyyy")
        End If
        If AppGlobals.Comp_CompanyDateType = BSDate Then
            Lbl_Header5.Text = "Report as on : " & BS_Date(CDate(ReportFilters(6)))
        Else
            Lbl_Header5.Text = "Report as on : " & Format(CDate(ReportFilters(6)), "dd-MM-yyyy")
        End If

        SetListViewResolution(MastList) : MastList.View = View.Details : MastList.GridLines = True : MastList.FullRowSelect = True
        ' pending sums amount over every masteropening row sharing this row's refno, mastercode
        ' and refcode, which gives the remaining balance of the reference. name and seri are
        ' looked up per row through correlated subqueries.
        Dim SqlQryStr As String = "select mastercode,mo.vchcode,mo.vchtype,refno,mo.dated,duedate,debitamt,(select name from master1 as m where m.code=mo.mastercode) as name,(select seriescode from tran1 where vchcode=mo.vchcode) as seri"
        SqlQryStr = SqlQryStr & ",(select sum(m.amount) from masteropening as m where m.refno=mo.refno and m.mastercode=mo.mastercode and m.refcode=mo.refcode) as pending"
        ' Only debit rows whose method is one of the four listed reference kinds are taken, for
        ' the single account code resolved from the name in ReportFilters(2), and within
        ' LocationStr's branch restriction.
        SqlQryStr = SqlQryStr + " from masteropening  mo LEFT JOIN tran1 t  ON t.vchcode = mo.vchcode where debitamt>0 and method in('new ref.','Adj. Ref.','Append Ref.','Advance') and mastercode=" & MasterData.MasterName2Code(CStr(ReportFilters(2)), 2, 0) & " " & LocationStr
        ' The date range applies to the reference's own date (mo.dated), inclusive at both ends.
        SqlQryStr = SqlQryStr + "  and mo.dated >= " & SqlFormatter.DateForDB(CDate(ReportFilters(4)), 0, False) & " and mo.dated <= " & SqlFormatter.DateForDB(CDate(ReportFilters(5)), 0, False) & "" & ""
        ' With "D", references not yet due by the as-on date are left out of the query. Any other
        ' value keeps every reference in the range.
        If ReportFilters(3) = "D" Then
            SqlQryStr = SqlQryStr + " and duedate <= " & SqlFormatter.DateForDB(CDate(ReportFilters(6)), 0, False) & "  "
        Else
            SqlQryStr = SqlQryStr + " "
        End If
        ' BeginUpdate suspends repainting. Both exits from the loop below, the abort check and the
        ' normal end, call EndUpdate to match it. tmpentercnt starts at 1 so the first record
        ' shows a non-zero progress.
        MastList.BeginUpdate() : Dim MasterRel As New ADODB.Recordset : MasterRel = QueryExecutor.RunSqlQueryReturn(SqlQryStr, 1) : tmpentercnt = 1 : DayDiff = 0
        Dim AgeDate As Date
        Do Until MasterRel.EOF = True
            ' An abort stops the loop mid-way and leaves the rows already added and the footer
            ' totals summed so far.
            If AppGlobals.reportAbort Then MastList.EndUpdate() : Exit Sub
            ' Progress is the 1-based record position over RecordCount; record 5 of 20 gives 25.
            ' The counter also advances for rows skipped just below.
            PrgressBar.Value = ((tmpentercnt / MasterRel.RecordCount) * 100) : tmpentercnt += 1
            ' References whose pending balance rounds to zero at the currency's decimal places are
            ' treated as settled and produce no row.
            If dr2no(MasterRel.Fields("Pending").Value, DefaultInfoSettings.CurrencyDecimalPlace) = 0 Then
                MasterRel.MoveNext() : Continue Do
            End If
            ' Every cell is cleared for each record so that ageing columns not hit by this record
            ' stay blank instead of keeping the previous row's values.
            GrpStr1(0) = "" : GrpStr1(1) = "" : GrpStr1(2) = "" : GrpStr1(3) = "" : GrpStr1(4) = "" : GrpStr1(5) = "" : GrpStr1(6) = "" : GrpStr1(7) = "" : GrpStr1(8) = "" : GrpStr1(9) = "" : GrpStr1(10) = "" : GrpStr1(11) = "" : GrpStr1(12) = "" : GrpStr1(13) = ""
            GrpStr1(0) = MasterRel.Fields("refno").Value
            ' A vchtype of 0 marks an opening-balance reference, shown as "Opn"; other types use
            ' the voucher type's short name.
            If MasterRel.Fields("vchtype").Value = 0 Then
                GrpStr1(1) = "Opn"
            Else
                GrpStr1(1) = MasterData.Vchtype2ShortName(CLng(MasterRel.Fields("vchtype").Value))
            End If

            If AppGlobals.Comp_CompanyDateType = BSDate Then
                GrpStr1(2) = BS_Date(CDate(MasterRel.Fields("dated").Value))
            Else
                GrpStr1(2) = Format(MasterRel.Fields("dated").Value, "dd-MM-yyyy")
            End If
            If AppGlobals.Comp_CompanyDateType = BSDate Then
                GrpStr1(3) = BS_Date(CDate(MasterRel.Fields("duedate").Value))
            Else
                GrpStr1(3) = Format(MasterRel.Fields("duedate").Value, "dd-MM-yyyy")
            End If
            GrpStr1(4) = dr2no(MasterRel.Fields("debitamt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
            ' A footer cell that is still blank is seeded with 0 so CDbl does not fail on the
            ' first addition. Totals are rounded to 2 decimals whatever the currency's decimal
            ' setting is.
            If Len(Trim(Throw_Total_Footer(4))) = 0 Then Throw_Total_Footer(4) = 0
            Throw_Total_Footer(4) = dr2no(CDbl(Throw_Total_Footer(4)) + CDbl(MasterRel.Fields("debitamt").Value), 2)

            GrpStr1(5) = dr2no(MasterRel.Fields("pending").Value, DefaultInfoSettings.CurrencyDecimalPlace)
            If Len(Trim(Throw_Total_Footer(5))) = 0 Then Throw_Total_Footer(5) = 0
            Throw_Total_Footer(5) = dr2no(CDbl(Throw_Total_Footer(5)) + CDbl(MasterRel.Fields("pending").Value), 2)
            ' Taking the date part drops any time of day. DateDiff then counts whole days only.
            If ReportFilters(3) = "B" Then
                AgeDate = CDate(MasterRel.Fields("dated").Value).Date
            Else
                AgeDate = CDate(MasterRel.Fields("Duedate").Value).Date
            End If
            ' Age is counted in whole days from the voucher date (basis "B") or the due date to
            ' the as-on date. For example, a due date of 10 Jan and an as-on date of 15 Feb give
            ' 36, which with slabs 0-30 and 31-60 falls in column 7.
            DayDiff = DateDiff(DateInterval.Day, AgeDate, CDate(ReportFilters(6)))
            ' Ranges are tested in slab order, and the first match wins. A DayDiff below the first
            ' slab's start, such as a negative age when the date is after the as-on date, or one
            ' falling in a gap between slabs, matches no branch. That row's pending amount then
            ' counts toward column 5's total but appears in no ageing column.
            If AppGlobals.NoOfSlab = 1 Then
                If (DayDiff >= clmstx(0)) And (DayDiff <= clmstx(1)) Then
                    GrpStr1(6) = dr2no(MasterRel.Fields("Pending").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(6))) = 0 Then Throw_Total_Footer(6) = 0
                    Throw_Total_Footer(6) = dr2no(CDbl(Throw_Total_Footer(6)) + CDbl(MasterRel.Fields("Pending").Value), 2)
                ElseIf (DayDiff >= clmstx(1) + 1) Then
                    GrpStr1(7) = dr2no(MasterRel.Fields("Pending").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(7))) = 0 Then Throw_Total_Footer(7) = 0
                    Throw_Total_Footer(7) = dr2no(CDbl(Throw_Total_Footer(7)) + CDbl(MasterRel.Fields("Pending").Value), 2)
                End If
            ElseIf AppGlobals.NoOfSlab = 2 Then
                If (DayDiff >= clmstx(0)) And (DayDiff <= clmstx(1)) Then
                    GrpStr1(6) = dr2no(MasterRel.Fields("Pending").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(6))) = 0 Then Throw_Total_Footer(6) = 0
                    Throw_Total_Footer(6) = dr2no(CDbl(Throw_Total_Footer(6)) + CDbl(MasterRel.Fields("Pending").Value), 2)
                ElseIf (DayDiff >= clmstx(2)) And (DayDiff <= clmstx(3)) Then
                    GrpStr1(7) = dr2no(MasterRel.Fields("Pending").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(7))) = 0 Then Throw_Total_Footer(7) = 0
                    Throw_Total_Footer(7) = dr2no(CDbl(Throw_Total_Footer(7)) + CDbl(MasterRel.Fields("Pending").Value), 2)
                ElseIf (DayDiff >= clmstx(3) + 1) Then
                    GrpStr1(8) = dr2no(MasterRel.Fields("Pending").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(8))) = 0 Then Throw_Total_Footer(8) = 0
                    Throw_Total_Footer(8) = dr2no(CDbl(Throw_Total_Footer(8)) + CDbl(MasterRel.Fields("Pending").Value), 2)
                End If
            ElseIf AppGlobals.NoOfSlab = 3 Then
                If (DayDiff >= clmstx(0)) And (DayDiff <= clmstx(1)) Then
                    GrpStr1(6) = dr2no(MasterRel.Fields("Pending").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(6))) = 0 Then Throw_Total_Footer(6) = 0
                    Throw_Total_Footer(6) = dr2no(CDbl(Throw_Total_Footer(6)) + CDbl(MasterRel.Fields("Pending").Value), 2)
                ElseIf (DayDiff >= clmstx(2)) And (DayDiff <= clmstx(3)) Then
                    GrpStr1(7) = dr2no(MasterRel.Fields("Pending").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(7))) = 0 Then Throw_Total_Footer(7) = 0
                    Throw_Total_Footer(7) = dr2no(CDbl(Throw_Total_Footer(7)) + CDbl(MasterRel.Fields("Pending").Value), 2)
                ElseIf (DayDiff >= clmstx(4)) And (DayDiff <= clmstx(5)) Then
                    GrpStr1(8) = dr2no(MasterRel.Fields("Pending").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(8))) = 0 Then Throw_Total_Footer(8) = 0
                    Throw_Total_Footer(8) = dr2no(CDbl(Throw_Total_Footer(8)) + CDbl(MasterRel.Fields("Pending").Value), 2)
                ElseIf (DayDiff >= clmstx(5) + 1) Then
                    GrpStr1(9) = dr2no(MasterRel.Fields("Pending").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(9))) = 0 Then Throw_Total_Footer(9) = 0
                    Throw_Total_Footer(9) = dr2no(CDbl(Throw_Total_Footer(9)) + CDbl(MasterRel.Fields("Pending").Value), 2)
                End If
            ElseIf AppGlobals.NoOfSlab = 4 Then
                If (DayDiff >= clmstx(0)) And (DayDiff <= clmstx(1)) Then
                    GrpStr1(6) = dr2no(MasterRel.Fields("Pending").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(6))) = 0 Then Throw_Total_Footer(6) = 0
                    Throw_Total_Footer(6) = dr2no(CDbl(Throw_Total_Footer(6)) + CDbl(MasterRel.Fields("Pending").Value), 2)
                ElseIf (DayDiff >= clmstx(2)) And (DayDiff <= clmstx(3)) Then
                    GrpStr1(7) = dr2no(MasterRel.Fields("Pending").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(7))) = 0 Then Throw_Total_Footer(7) = 0
                    Throw_Total_Footer(7) = dr2no(CDbl(Throw_Total_Footer(7)) + CDbl(MasterRel.Fields("Pending").Value), 2)
                ElseIf (DayDiff >= clmstx(4)) And (DayDiff <= clmstx(5)) Then
                    GrpStr1(8) = dr2no(MasterRel.Fields("Pending").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(8))) = 0 Then Throw_Total_Footer(8) = 0
                    Throw_Total_Footer(8) = dr2no(CDbl(Throw_Total_Footer(8)) + CDbl(MasterRel.Fields("Pending").Value), 2)
                ElseIf (DayDiff >= clmstx(6)) And (DayDiff <= clmstx(7)) Then
                    GrpStr1(9) = dr2no(MasterRel.Fields("Pending").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(9))) = 0 Then Throw_Total_Footer(9) = 0
                    Throw_Total_Footer(9) = dr2no(CDbl(Throw_Total_Footer(9)) + CDbl(MasterRel.Fields("Pending").Value), 2)
                ElseIf (DayDiff >= clmstx(7) + 1) Then
                    ' With 4 slabs, the overflow amount goes to index 10, the fifth ageing column.
                    GrpStr1(10) = dr2no(MasterRel.Fields("Pending").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(10))) = 0 Then Throw_Total_Footer(10) = 0
                    Throw_Total_Footer(10) = dr2no(CDbl(Throw_Total_Footer(10)) + CDbl(MasterRel.Fields("Pending").Value), 2)
                End If
            ElseIf AppGlobals.NoOfSlab = 5 Then
                If (DayDiff >= clmstx(0)) And (DayDiff <= clmstx(1)) Then
                    GrpStr1(6) = dr2no(MasterRel.Fields("Pending").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(6))) = 0 Then Throw_Total_Footer(6) = 0
                    Throw_Total_Footer(6) = dr2no(CDbl(Throw_Total_Footer(6)) + CDbl(MasterRel.Fields("Pending").Value), 2)
                ElseIf (DayDiff >= clmstx(2)) And (DayDiff <= clmstx(3)) Then
                    GrpStr1(7) = dr2no(MasterRel.Fields("Pending").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(7))) = 0 Then Throw_Total_Footer(7) = 0
                    Throw_Total_Footer(7) = dr2no(CDbl(Throw_Total_Footer(7)) + CDbl(MasterRel.Fields("Pending").Value), 2)
                ElseIf (DayDiff >= clmstx(4)) And (DayDiff <= clmstx(5)) Then
                    GrpStr1(8) = dr2no(MasterRel.Fields("Pending").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(8))) = 0 Then Throw_Total_Footer(8) = 0
                    Throw_Total_Footer(8) = dr2no(CDbl(Throw_Total_Footer(8)) + CDbl(MasterRel.Fields("Pending").Value), 2)
                ElseIf (DayDiff >= clmstx(6)) And (DayDiff <= clmstx(7)) Then
                    GrpStr1(9) = dr2no(MasterRel.Fields("Pending").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(9))) = 0 Then Throw_Total_Footer(9) = 0
                    Throw_Total_Footer(9) = dr2no(CDbl(Throw_Total_Footer(9)) + CDbl(MasterRel.Fields("Pending").Value), 2)
                ElseIf (DayDiff >= clmstx(8)) And (DayDiff <= clmstx(9)) Then
                    GrpStr1(10) = dr2no(MasterRel.Fields("Pending").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(10))) = 0 Then Throw_Total_Footer(10) = 0
                    Throw_Total_Footer(10) = dr2no(CDbl(Throw_Total_Footer(10)) + CDbl(MasterRel.Fields("Pending").Value), 2)
                ElseIf (DayDiff >= clmstx(9) + 1) Then
                    ' With 5 slabs, index 11 is the overflow column, the highest cell index the
                    ' report fills; GrpStr1 resets indexes up to 13.
                    GrpStr1(11) = dr2no(MasterRel.Fields("Pending").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(11))) = 0 Then Throw_Total_Footer(11) = 0
                    Throw_Total_Footer(11) = dr2no(CDbl(Throw_Total_Footer(11)) + CDbl(MasterRel.Fields("Pending").Value), 2)
                End If
            End If
            ' The row's cells are passed along with its voucher code, so the entry carries the
            ' voucher it came from.
            AddListViewItem(MastList, GrpStr1, CLng(MasterRel.Fields("Vchcode").Value), 1, 1, 1, 0)
            ' The Tag is a semicolon-separated descriptor ("BillReferenceDetails", a flag, the
            ' account name, the reference number and another flag). It carries the account and
            ' reference with the row, so any consumer that splits it on ";" depends on this field
            ' order.
            LvItem = New ListViewItem(GrpStr1) : LvItem.Tag = "BillReferenceDetails" & ";" & "N" & ";" & MasterRel.Fields("name").Value & ";" & MasterRel.Fields("refno").Value & ";" & "N" & ";"
            MastList.Items.Add(LvItem)
            ' MoveNext sits at the end of the body, and the skip branch has its own MoveNext, so
            ' every path through the loop advances the recordset.
            MasterRel.MoveNext()
        Loop
        MastList.EndUpdate()
        ' A completed run sets the same global flags as the early refresh exit and hides the
        ' progress bar. DoEvents lets the form repaint with the finished list.
        AppGlobals.tmpentercnt = True : AppGlobals.reportAbort = True : PrgressBar.Visible = False : Application.DoEvents()
    End Sub
#End Region

End Class
