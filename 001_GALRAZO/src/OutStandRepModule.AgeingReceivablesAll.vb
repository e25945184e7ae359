' Builds an ageing report of outstanding receivables in a ListView, one row per account with its
' pending amount split into day-range slabs. The column set comes from the report filters and the
' AppGlobals slab settings. Accounts are read first; for each one a second query lists its open
' references, and each reference's age is measured against the as-on date to pick a slab. An
' account row is added only when its total is positive. With bill-wise detail on, the account's
' reference rows follow it, then a blank row. Footer totals build up in Throw_Total_Footer, one
' cell per column.
Imports ADODB
Partial Public Class OutStandRepModule


    ''' <summary>
    ''' Column index UpIDt and footer index are the same number throughout, so Throw_Total_Footer(i)
    ''' always sums the values shown in column i. ReportFilters is read by position: 0 selection
    ''' mode, 1 group name, 2 account or category name, 3 "B" for bill-date ageing or "D" for
    ''' due-date ageing, 4 and 5 the date range, 6 the as-on date, 7 the column expression for the
    ''' party name and sort order, 8 "Y" for mobile, 9 "N" for the tran1 v21 condition, 10 "Y" for
    ''' bill-wise rows.
    ''' </summary>
    Public Sub AgeingReceivablesAll(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label,
                              ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label,
                              ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim tmpint As Long
        ' When the refresh box is checked and ReportReload is already True, the method only sets
        ' the two AppGlobals flags, hides the progress bar and returns, leaving the list as it is.
        ' A full build sets ReportReload to True below, so a later call with refresh checked
        ' returns here until the caller clears the flag.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            Exit Sub
        End If
        ' Set before any work, so the early return above applies to the next call even if this
        ' build is aborted part way.
        ReportReload = True
        LableHading.Text = "Ageing (Receivables)"
        ' Items and columns are both cleared because the column layout changes with the filters
        ' and the slab count, and old rows would not line up with the new columns.
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()
        ' Throw_Total_Footer is handed over here before any row adds into it; later code adds into
        ' its cells in place and treats a blank cell as zero.
        ClearFooterVariable(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        Dim SQL2 As String = ""
        ' SQL2 limits by seriescode when one branch or a branch group is chosen, and stays empty
        ' for ALL. It is applied only inside the account-level Pending subquery.
        If AppGlobals.ReportBranchName <> "ALL" Then
            If AppGlobals.ReportBranchGroup = "ONE" Then
                SQL2 = SQL2 + " and seriescode in (" & Quote2(AppGlobals.ReportBranchName, False) & " ) "
            ElseIf AppGlobals.ReportBranchGroup = "GROUP" Then
                SQL2 = SQL2 + " and seriescode in (" & Quote2(AppGlobals.ReportBranchName, True) & " ) "
            End If
        End If
        ' FieldName holds one row's cell texts, with 11 cells (0 to 10). The widest row is
        ' Account, Mobile, Ref No., Date, Total and six slab columns, which is 11 cells.
        ' FieldValue keeps the slab bounds in pairs: slab k has its start at index 2k-2 and its
        ' end at 2k-1.
        Dim FieldName(10) As String, FieldValue(10) As Object
        Dim UpIDt As Integer

        ' Columns are added in the same order that UpIDt later fills cells: Account, optional
        ' Mobile, optional Ref No. and Date, Total, then the slabs. A change here must be mirrored
        ' in both row builders below.
        MastList.Columns.Add("Account", 200, HorizontalAlignment.Left)
        If ReportFilters(8) = "Y" Then MastList.Columns.Add("Mobile No", 125, HorizontalAlignment.Left)
        If ReportFilters(10) = "Y" Then
            MastList.Columns.Add("Ref No.", 70, HorizontalAlignment.Center)
            ' The date column's title follows the ageing basis. "B" ages from the bill date, and
            ' anything else ages from the due date.
            If ReportFilters(3) = "B" Then
                MastList.Columns.Add("Date", 90, HorizontalAlignment.Left)
            Else
                MastList.Columns.Add("Due Date", 90, HorizontalAlignment.Left)
            End If
        End If
        MastList.Columns.Add("Total Amt.", 100, HorizontalAlignment.Right)
        Dim outstr As String = "", AcGlType As String
        ' The bounds are copied into FieldValue even for slabs beyond NoOfSlab. Those extra bounds
        ' are never read, because each branch below tests only its own slabs.
        FieldValue(0) = AppGlobals.StartSlab1
        FieldValue(1) = AppGlobals.EndSlab1
        FieldValue(2) = AppGlobals.StartSlab2
        FieldValue(3) = AppGlobals.EndSlab2
        FieldValue(4) = AppGlobals.StartSlab3
        FieldValue(5) = AppGlobals.EndSlab3
        FieldValue(6) = AppGlobals.StartSlab4
        FieldValue(7) = AppGlobals.EndSlab4
        FieldValue(8) = AppGlobals.StartSlab5
        FieldValue(9) = AppGlobals.EndSlab5
        ' N slabs give N ranged columns plus one open-ended column starting one day after the last
        ' end. For example, NoOfSlab = 3 with 0-30, 31-60 and 61-90 gives the headers (0-30),
        ' (31-60), (61-90) and (>= 91) Days. Any NoOfSlab outside 1 to 5 adds no slab columns.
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
        ' The font, view and colour settings are applied after all columns exist.
        changeFontOfLstview(MastList)
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        SColorListView("AgeingReceivables", MastList)
        ' The date range header uses ADDate when the company date type matches CompDateType;
        ' otherwise it formats the dates as dd-MM-yyyy.
        If AppGlobals.Comp_CompanyDateType = CompDateType Then
            Lbl_Header3.Text = "From : " & ADDate(ReportFilters(4)) & " To : " & ADDate(ReportFilters(5))
        Else
            Lbl_Header3.Text = "From : " & Format(CDate(ReportFilters(4)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(5)), "dd-MM-yyyy")
        End If
        Lbl_Header5.Text = "Report as on : " & ReportFilters(6)
        ' The as-on date decides every age bucket, so the header shows it in the same date style
        ' as the range above.
        If AppGlobals.Comp_CompanyDateType = CompDateType Then
            Lbl_Header5.Text = "Report as on : " & ADDate(ReportFilters(6))
        Else
            Lbl_Header5.Text = "Report as on : " & Format(CDate(ReportFilters(6)), "dd-MM-yyyy")
        End If


        ' The second header line states which accounts were chosen. Names come from filter 2 for
        ' ONE and CATEGORY, and from filter 1 for GROUP.
        If ReportFilters(0) = "ONE" Then
            Lbl_Header2.Text = "AccountName : " & ReportFilters(2)
        ElseIf ReportFilters(0) = "GROUP" Then
            Lbl_Header2.Text = "AccountGroup : " & ReportFilters(1)
        ElseIf ReportFilters(0) = "CATEGORY" Then
            Lbl_Header2.Text = "AccountCategory : " & ReportFilters(2)
        ElseIf ReportFilters(0) = "ALL" Then
            Lbl_Header2.Text = "All Accounts "
        ElseIf ReportFilters(0) = "SELECTED" Then
            Lbl_Header2.Text = "Selected"
        End If
        ' AcGlType is the condition placed after "where code" in the account query. ONE compares
        ' with a single code, and the other modes use an IN list or subquery. For GROUP, the IN
        ' list is CoAcList's output followed by -1.
        If ReportFilters(0) = "ONE" Then
            AcGlType = " = " & MasterData.MasterName2Code(ReportFilters(2), 2, 0)
        ElseIf ReportFilters(0) = "GROUP" Then
            AcGlType = " in (select m1.code from master1 as m1 where m1.parentgrp in ( " & CoAcList(ReportFilters(1), False) & "-1 )) "
        ElseIf ReportFilters(0) = "ALL" Then
            AcGlType = " in (select m1.code from master1 as m1 where m1.mastertype=2) "
        ElseIf ReportFilters(0) = "SELECTED" Then
            AcGlType = " in (" & AppGlobals.TempSelectedAccount & ") "
        ElseIf ReportFilters(0) = "CATEGORY" Then
            AcGlType = " in (select mastercode from mastercategory where catecode=" & MasterData.MasterName2Code(ReportFilters(2), 101, 0) & ") "
        End If
        ' ReportFilters(7) is inserted as a raw column expression, both for the displayed
        ' PartyName and for the sort order. name feeds the row tag, code drives the per-account
        ' queries and t18 fills the Mobile column.
        Dim SqlCmd1 As String = "select " & ReportFilters(7) & " as PartyName ,name,code,t18 from master1 where code " & AcGlType & " order by " & ReportFilters(7) & " "
        ' Repainting stays suspended until EndUpdate at the end, so every add, including the bill
        ' rows, is drawn once.
        MastList.BeginUpdate()
        Dim Mastrs As New Recordset, MastSQLcmd As String
        Mastrs = QueryS.RunSqlQueryReturn(SqlCmd1, 1)
        ' tmpint counts accounts from 1 and feeds the progress bar. For example, with 4 accounts
        ' the bar reads 25, 50, 75 and 100.
        tmpint = 1
        While Not Mastrs.EOF
            ' These Dims have initialisers inside the loop, so every accumulator starts at zero
            ' again for each account. Without that, one account's amounts would carry into the
            ' next.
            Dim SlabAmt1 As Double = 0, SlabAmt2 As Double = 0, SlabAmt3 As Double = 0, SlabAmt4 As Double = 0, SlabAmt5 As Double = 0, SlabAmt6 As Double = 0, TotCLAmt As Double = 0
            Dim NoOfDaysDiff As Object

            ' The flag is checked once per account. Because the method sets reportAbort to True
            ' when it finishes, the caller must clear it before a new build, or no accounts will
            ' be processed.
            If AppGlobals.reportAbort Then Exit While
            PrgressBar.Value = ((tmpint / Mastrs.RecordCount) * 100)
            tmpint += 1

            ' Returns one row per open reference of this account. Pending sums every MasterOpening
            ' amount with the same refcode and account inside the date range, which gives that
            ' reference's remaining balance.
            MastSQLcmd = " select mastercode,Vchtype,Dated,Duedate "
            MastSQLcmd = MastSQLcmd & " ,(select sum(M.amount) from MasterOpening as M where M.refcode=MasterOpening.Refcode and M.mastercode=masteropening.mastercode "
            MastSQLcmd = MastSQLcmd & "  and dated >= " & FromDateFormat(CDate(ReportFilters(4)), 0, False) & " and dated <= " & FromDateFormat(CDate(ReportFilters(5)), 0, False) & " "
            ' With filter 9 set to "N", only amounts from vouchers meeting the tran1 v21 condition
            ' in the chosen branch, or with vchcode 0, count toward Pending.
            If ReportFilters(9) = "N" Then MastSQLcmd = MastSQLcmd & " and (M.vchcode in(select m.vchcode from tran1 as m where m.v21=0 " & SQL2 & ") or M.vchcode=0)  "
            MastSQLcmd = MastSQLcmd & " ) as Pending "
            ' A reference is listed only when it is raised by a debit entry whose method is one of
            ' these four kinds. The outer query filters by v21 but not by branch.
            MastSQLcmd = MastSQLcmd & " from masteropening where mastercode = " & Mastrs.Fields("code").Value & " and method in('new ref.','Adj. Ref.','Append Ref.','Advance') and DebitAmt>0 "
            If ReportFilters(9) = "N" Then MastSQLcmd = MastSQLcmd & " and (vchcode in (select m.vchcode from tran1 as m where m.v21=0) or vchcode=0) "
            MastSQLcmd = MastSQLcmd & "  and dated >= " & FromDateFormat(CDate(ReportFilters(4)), 0, False) & " and dated <= " & FromDateFormat(CDate(ReportFilters(5)), 0, False) & " "
            ' In due-date mode, references not yet due by the as-on date are left out. Bill-date
            ' mode adds no such limit.
            If ReportFilters(3) = "D" Then
                MastSQLcmd = MastSQLcmd & " and duedate <= " & FromDateFormat(CDate(ReportFilters(6)), 0, False) & "  "
            Else
                MastSQLcmd = MastSQLcmd & " "
            End If
            Dim Brs As New Recordset, ReportDate As Date
            Brs = QueryS.RunSqlQueryReturn(MastSQLcmd, 1)
            ' The age is measured per reference. NoOfDaysDiff is zero only until the first row is
            ' read.
            NoOfDaysDiff = 0
            While Not Brs.EOF
                ' The age is the number of days from the chosen reference date to the as-on date.
                ' For example, a bill dated 1 March with an as-on date of 15 April gives 45 days.
                If ReportFilters(3) = "B" Then ReportDate = CDate(Brs.Fields("dated").Value) Else ReportDate = CDate(Brs.Fields("Duedate").Value)
                NoOfDaysDiff = DateDiff(DateInterval.Day, ReportDate, CDate(ReportFilters(6)))
                ' Each reference goes into the first slab whose range holds its age, or into the
                ' overflow slab when the age passes the last end. With slabs 0-30 and 31-60, an
                ' age of 45 goes to SlabAmt2 and an age of 75 to SlabAmt3. An age below the first
                ' start, or one in a gap between slabs, is counted nowhere and does not reach the
                ' total.
                If AppGlobals.NoOfSlab = 1 Then
                    If NoOfDaysDiff >= FieldValue(0) And NoOfDaysDiff <= FieldValue(1) Then
                        ' Pending is rounded to the currency's decimal places before it is added,
                        ' so the slab sums match the rounded figures shown later.
                        SlabAmt1 += CDbl(FGCV(Brs.Fields("Pending").Value, CompanyS.CurrencyDecimalPlace))
                    ElseIf NoOfDaysDiff >= FieldValue(1) + 1 Then
                        SlabAmt2 += CDbl(FGCV(Brs.Fields("Pending").Value, CompanyS.CurrencyDecimalPlace))
                    End If
                ElseIf AppGlobals.NoOfSlab = 2 Then
                    If NoOfDaysDiff >= FieldValue(0) And NoOfDaysDiff <= FieldValue(1) Then
                        SlabAmt1 += CDbl(FGCV(Brs.Fields("Pending").Value, CompanyS.CurrencyDecimalPlace))
                    ElseIf NoOfDaysDiff >= FieldValue(2) And NoOfDaysDiff <= FieldValue(3) Then
                        SlabAmt2 += CDbl(FGCV(Brs.Fields("Pending").Value, CompanyS.CurrencyDecimalPlace))
                    ElseIf NoOfDaysDiff >= FieldValue(3) + 1 Then
                        SlabAmt3 += CDbl(FGCV(Brs.Fields("Pending").Value, CompanyS.CurrencyDecimalPlace))
                    End If
                ElseIf AppGlobals.NoOfSlab = 3 Then
                    If NoOfDaysDiff >= FieldValue(0) And NoOfDaysDiff <= FieldValue(1) Then
                        SlabAmt1 += CDbl(FGCV(Brs.Fields("Pending").Value, CompanyS.CurrencyDecimalPlace))
                    ElseIf NoOfDaysDiff >= FieldValue(2) And NoOfDaysDiff <= FieldValue(3) Then
                        SlabAmt2 += CDbl(FGCV(Brs.Fields("Pending").Value, CompanyS.CurrencyDecimalPlace))
                    ElseIf NoOfDaysDiff >= FieldValue(4) And NoOfDaysDiff <= FieldValue(5) Then
                        SlabAmt3 += CDbl(FGCV(Brs.Fields("Pending").Value, CompanyS.CurrencyDecimalPlace))
                    ElseIf NoOfDaysDiff >= FieldValue(5) + 1 Then
                        SlabAmt4 += CDbl(FGCV(Brs.Fields("Pending").Value, CompanyS.CurrencyDecimalPlace))
                    End If
                ElseIf AppGlobals.NoOfSlab = 4 Then
                    If NoOfDaysDiff >= FieldValue(0) And NoOfDaysDiff <= FieldValue(1) Then
                        SlabAmt1 += CDbl(FGCV(Brs.Fields("Pending").Value, CompanyS.CurrencyDecimalPlace))
                    ElseIf NoOfDaysDiff >= FieldValue(2) And NoOfDaysDiff <= FieldValue(3) Then
                        SlabAmt2 += CDbl(FGCV(Brs.Fields("Pending").Value, CompanyS.CurrencyDecimalPlace))
                    ElseIf NoOfDaysDiff >= FieldValue(4) And NoOfDaysDiff <= FieldValue(5) Then
                        SlabAmt3 += CDbl(FGCV(Brs.Fields("Pending").Value, CompanyS.CurrencyDecimalPlace))
                    ElseIf NoOfDaysDiff >= FieldValue(6) And NoOfDaysDiff <= FieldValue(7) Then
                        SlabAmt4 += CDbl(FGCV(Brs.Fields("Pending").Value, CompanyS.CurrencyDecimalPlace))
                    ElseIf NoOfDaysDiff >= FieldValue(7) + 1 Then
                        SlabAmt5 += CDbl(FGCV(Brs.Fields("Pending").Value, CompanyS.CurrencyDecimalPlace))
                    End If
                ElseIf AppGlobals.NoOfSlab = 5 Then
                    If NoOfDaysDiff >= FieldValue(0) And NoOfDaysDiff <= FieldValue(1) Then
                        SlabAmt1 += CDbl(FGCV(Brs.Fields("Pending").Value, CompanyS.CurrencyDecimalPlace))
                    ElseIf NoOfDaysDiff >= FieldValue(2) And NoOfDaysDiff <= FieldValue(3) Then
                        SlabAmt2 += CDbl(FGCV(Brs.Fields("Pending").Value, CompanyS.CurrencyDecimalPlace))
                    ElseIf NoOfDaysDiff >= FieldValue(4) And NoOfDaysDiff <= FieldValue(5) Then
                        SlabAmt3 += CDbl(FGCV(Brs.Fields("Pending").Value, CompanyS.CurrencyDecimalPlace))
                    ElseIf NoOfDaysDiff >= FieldValue(6) And NoOfDaysDiff <= FieldValue(7) Then
                        SlabAmt4 += CDbl(FGCV(Brs.Fields("Pending").Value, CompanyS.CurrencyDecimalPlace))
                    ElseIf NoOfDaysDiff >= FieldValue(8) And NoOfDaysDiff <= FieldValue(9) Then
                        SlabAmt5 += CDbl(FGCV(Brs.Fields("Pending").Value, CompanyS.CurrencyDecimalPlace))
                    ElseIf NoOfDaysDiff >= FieldValue(9) + 1 Then
                        SlabAmt6 += CDbl(FGCV(Brs.Fields("Pending").Value, CompanyS.CurrencyDecimalPlace))
                    End If

                End If
                Brs.MoveNext()
            End While

            ' FieldName is reused for every account and bill row, so its cells are blanked before
            ' the new values go in.
            FieldName(0) = ""
            FieldName(1) = ""
            FieldName(2) = ""
            FieldName(3) = ""
            FieldName(4) = ""
            FieldName(5) = ""
            FieldName(6) = ""
            FieldName(7) = ""
            FieldName(8) = ""
            ' Only the accumulators used by the current slab count can be non-zero, so this sum is
            ' the account's total over all buckets.
            TotCLAmt = SlabAmt1 + SlabAmt2 + SlabAmt3 + SlabAmt4 + SlabAmt5 + SlabAmt6
            ' An account whose bucketed total is zero or negative adds no row, no footer amount
            ' and no bill rows.
            If TotCLAmt > 0 Then
                ' UpIDt moves across the columns in the order they were added, so optional columns
                ' shift every later index. For example, with Mobile on and bill-wise off, Total is
                ' at 2 and the first slab is at 3.
                UpIDt = 0
                FieldName(UpIDt) = Mastrs.Fields("PartyName").Value
                UpIDt = UpIDt + 1
                If ReportFilters(8) = "Y" Then
                    FieldName(UpIDt) = Mastrs.Fields("t18").Value
                    UpIDt = UpIDt + 1
                End If
                If ReportFilters(10) = "Y" Then
                    FieldName(UpIDt) = ""
                    UpIDt = UpIDt + 1
                    FieldName(UpIDt) = ""
                    UpIDt = UpIDt + 1
                End If
                ' The Total cell shows the rounded sum of the slabs. For example, 500 in the first
                ' slab and 300 in overflow gives 800.
                FieldName(UpIDt) = FGCV(TotCLAmt, CompanyS.CurrencyDecimalPlace)
                ' A blank footer cell is set to 0 first, because adding a number to an empty
                ' string would fail to convert. The footer then holds a rounded running total as
                ' text.
                If Len(Trim(Throw_Total_Footer(UpIDt))) = 0 Then Throw_Total_Footer(UpIDt) = 0
                Throw_Total_Footer(UpIDt) = FGCV(Throw_Total_Footer(UpIDt) + TotCLAmt, CompanyS.CurrencyDecimalPlace)
                UpIDt = UpIDt + 1
                ' The last column always holds the overflow bucket. The sum adds the higher
                ' accumulators as well, but for this slab count only SlabAmt2 can be non-zero
                ' there.
                If AppGlobals.NoOfSlab = 1 Then
                    FieldName(UpIDt) = FGCV(SlabAmt1, CompanyS.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(UpIDt))) = 0 Then Throw_Total_Footer(UpIDt) = 0
                    Throw_Total_Footer(UpIDt) = FGCV(Throw_Total_Footer(UpIDt) + SlabAmt1, CompanyS.CurrencyDecimalPlace)
                    UpIDt = UpIDt + 1
                    FieldName(UpIDt) = FGCV(SlabAmt2 + SlabAmt3 + SlabAmt4 + SlabAmt5 + SlabAmt6, CompanyS.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(UpIDt))) = 0 Then Throw_Total_Footer(UpIDt) = 0
                    Throw_Total_Footer(UpIDt) = FGCV(Throw_Total_Footer(UpIDt) + (SlabAmt2 + SlabAmt3 + SlabAmt4 + SlabAmt5 + SlabAmt6), CompanyS.CurrencyDecimalPlace)
                    UpIDt = UpIDt + 1

                ElseIf AppGlobals.NoOfSlab = 2 Then
                    FieldName(UpIDt) = FGCV(SlabAmt1, CompanyS.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(UpIDt))) = 0 Then Throw_Total_Footer(UpIDt) = 0
                    Throw_Total_Footer(UpIDt) = FGCV(Throw_Total_Footer(UpIDt) + SlabAmt1, CompanyS.CurrencyDecimalPlace)
                    UpIDt = UpIDt + 1
                    FieldName(UpIDt) = FGCV(SlabAmt2, CompanyS.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(UpIDt))) = 0 Then Throw_Total_Footer(UpIDt) = 0
                    Throw_Total_Footer(UpIDt) = FGCV(Throw_Total_Footer(UpIDt) + SlabAmt2, CompanyS.CurrencyDecimalPlace)
                    UpIDt = UpIDt + 1
                    FieldName(UpIDt) = FGCV(SlabAmt3 + SlabAmt4 + SlabAmt5 + SlabAmt6, CompanyS.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(UpIDt))) = 0 Then Throw_Total_Footer(UpIDt) = 0
                    Throw_Total_Footer(UpIDt) = FGCV(Throw_Total_Footer(UpIDt) + (SlabAmt3 + SlabAmt4 + SlabAmt5 + SlabAmt6), CompanyS.CurrencyDecimalPlace)
                    UpIDt = UpIDt + 1

                ElseIf AppGlobals.NoOfSlab = 3 Then
                    FieldName(UpIDt) = FGCV(SlabAmt1, CompanyS.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(UpIDt))) = 0 Then Throw_Total_Footer(UpIDt) = 0
                    Throw_Total_Footer(UpIDt) = FGCV(Throw_Total_Footer(UpIDt) + SlabAmt1, CompanyS.CurrencyDecimalPlace)
                    UpIDt = UpIDt + 1
                    FieldName(UpIDt) = FGCV(SlabAmt2, CompanyS.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(UpIDt))) = 0 Then Throw_Total_Footer(UpIDt) = 0
                    Throw_Total_Footer(UpIDt) = FGCV(Throw_Total_Footer(UpIDt) + SlabAmt2, CompanyS.CurrencyDecimalPlace)
                    UpIDt = UpIDt + 1
                    FieldName(UpIDt) = FGCV(SlabAmt3, CompanyS.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(UpIDt))) = 0 Then Throw_Total_Footer(UpIDt) = 0
                    Throw_Total_Footer(UpIDt) = FGCV(Throw_Total_Footer(UpIDt) + SlabAmt3, CompanyS.CurrencyDecimalPlace)
                    UpIDt = UpIDt + 1
                    FieldName(UpIDt) = FGCV(SlabAmt4 + SlabAmt5 + SlabAmt6, CompanyS.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(UpIDt))) = 0 Then Throw_Total_Footer(UpIDt) = 0
                    Throw_Total_Footer(UpIDt) = FGCV(Throw_Total_Footer(UpIDt) + (SlabAmt4 + SlabAmt5 + SlabAmt6), CompanyS.CurrencyDecimalPlace)
                    UpIDt = UpIDt + 1

                ElseIf AppGlobals.NoOfSlab = 4 Then
                    FieldName(UpIDt) = FGCV(SlabAmt1, CompanyS.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(UpIDt))) = 0 Then Throw_Total_Footer(UpIDt) = 0
                    Throw_Total_Footer(UpIDt) = FGCV(Throw_Total_Footer(UpIDt) + SlabAmt1, CompanyS.CurrencyDecimalPlace)
                    UpIDt = UpIDt + 1
                    FieldName(UpIDt) = FGCV(SlabAmt2, CompanyS.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(UpIDt))) = 0 Then Throw_Total_Footer(UpIDt) = 0
                    Throw_Total_Footer(UpIDt) = FGCV(Throw_Total_Footer(UpIDt) + SlabAmt2, CompanyS.CurrencyDecimalPlace)
                    UpIDt = UpIDt + 1
                    FieldName(UpIDt) = FGCV(SlabAmt3, CompanyS.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(UpIDt))) = 0 Then Throw_Total_Footer(UpIDt) = 0
                    Throw_Total_Footer(UpIDt) = FGCV(Throw_Total_Footer(UpIDt) + SlabAmt3, CompanyS.CurrencyDecimalPlace)
                    UpIDt = UpIDt + 1
                    FieldName(UpIDt) = FGCV(SlabAmt4, CompanyS.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(UpIDt))) = 0 Then Throw_Total_Footer(UpIDt) = 0
                    Throw_Total_Footer(UpIDt) = FGCV(Throw_Total_Footer(UpIDt) + SlabAmt4, CompanyS.CurrencyDecimalPlace)
                    UpIDt = UpIDt + 1
                    FieldName(UpIDt) = FGCV(SlabAmt5 + SlabAmt6, CompanyS.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(UpIDt))) = 0 Then Throw_Total_Footer(UpIDt) = 0
                    Throw_Total_Footer(UpIDt) = FGCV(Throw_Total_Footer(UpIDt) + (SlabAmt5 + SlabAmt6), CompanyS.CurrencyDecimalPlace)
                    UpIDt = UpIDt + 1

                ElseIf AppGlobals.NoOfSlab = 5 Then
                    FieldName(UpIDt) = FGCV(SlabAmt1, CompanyS.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(UpIDt))) = 0 Then Throw_Total_Footer(UpIDt) = 0
                    Throw_Total_Footer(UpIDt) = FGCV(Throw_Total_Footer(UpIDt) + SlabAmt1, CompanyS.CurrencyDecimalPlace)
                    UpIDt = UpIDt + 1
                    FieldName(UpIDt) = FGCV(SlabAmt2, CompanyS.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(UpIDt))) = 0 Then Throw_Total_Footer(UpIDt) = 0
                    Throw_Total_Footer(UpIDt) = FGCV(Throw_Total_Footer(UpIDt) + SlabAmt2, CompanyS.CurrencyDecimalPlace)
                    UpIDt = UpIDt + 1
                    FieldName(UpIDt) = FGCV(SlabAmt3, CompanyS.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(UpIDt))) = 0 Then Throw_Total_Footer(UpIDt) = 0
                    Throw_Total_Footer(UpIDt) = FGCV(Throw_Total_Footer(UpIDt) + SlabAmt3, CompanyS.CurrencyDecimalPlace)
                    UpIDt = UpIDt + 1
                    FieldName(UpIDt) = FGCV(SlabAmt4, CompanyS.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(UpIDt))) = 0 Then Throw_Total_Footer(UpIDt) = 0
                    Throw_Total_Footer(UpIDt) = FGCV(Throw_Total_Footer(UpIDt) + SlabAmt4, CompanyS.CurrencyDecimalPlace)
                    UpIDt = UpIDt + 1
                    FieldName(UpIDt) = FGCV(SlabAmt5, CompanyS.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(UpIDt))) = 0 Then Throw_Total_Footer(UpIDt) = 0
                    Throw_Total_Footer(UpIDt) = FGCV(Throw_Total_Footer(UpIDt) + SlabAmt5, CompanyS.CurrencyDecimalPlace)
                    UpIDt = UpIDt + 1
                    FieldName(UpIDt) = FGCV(SlabAmt6, CompanyS.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(UpIDt))) = 0 Then Throw_Total_Footer(UpIDt) = 0
                    Throw_Total_Footer(UpIDt) = FGCV(Throw_Total_Footer(UpIDt) + SlabAmt6, CompanyS.CurrencyDecimalPlace)
                    UpIDt = UpIDt + 1
                End If

                ' The account row's tag is a semicolon-separated string: a handler name, the
                ' account name and filters 3 to 8.
                Dim Mitm1 As ListViewItem = New ListViewItem(FieldName)
                Mitm1.Tag = "OnEnterAgeingReceivables;" & Mastrs.Fields("name").Value & ";" & ReportFilters(3) & ";" & ReportFilters(4) & ";" & ReportFilters(5) & ";" & ReportFilters(6) & ";" & ReportFilters(7) & ";" & ReportFilters(8) & ";"
                MastList.Items.Add(Mitm1)
                ' Bill-wise mode lists each open reference of this account under its account row,
                ' in date and voucher order.
                If ReportFilters(10) = "Y" Then
                    ' Here Pending sums every amount with the same refno, account and refcode. It
                    ' has no date or tran1 condition, while the reference rows themselves are
                    ' filtered the same way as the account-level query.
                    MastSQLcmd = "select mastercode,vchcode,vchtype,refno,dated,duedate,debitamt,(select name from master1 as m where m.code=masteropening.mastercode) as name,(select seriescode from tran1 where vchcode=masteropening.vchcode) as seri"
                    MastSQLcmd += ",(select sum(m.amount)   from masteropening as m where m.refno=masteropening.refno and m.mastercode=masteropening.mastercode and m.refcode=masteropening.refcode) as pending"
                    MastSQLcmd = MastSQLcmd & " from masteropening where debitamt>0 and method in('new ref.','Adj. Ref.','Append Ref.','Advance') and mastercode=" & Mastrs.Fields("code").Value & " "
                    MastSQLcmd = MastSQLcmd & "  and dated >= " & FromDateFormat(CDate(ReportFilters(4)), 0, False) & " and dated <= " & FromDateFormat(CDate(ReportFilters(5)), 0, False)
                    If ReportFilters(9) = "N" Then MastSQLcmd = MastSQLcmd & " and (vchcode in (select m.vchcode from tran1 as m where m.v21=0) or vchcode=0) "
                    If ReportFilters(3) = "D" Then MastSQLcmd = MastSQLcmd & " and duedate <= " & FromDateFormat(CDate(ReportFilters(6)), 0, False) & "  "
                    MastSQLcmd = MastSQLcmd & " order by dated,vchcode"

                    Dim Artrs As New Recordset, DueDate As Date
                    ' A copy of the footer is taken before any bill row adds to it, so it can be
                    ' put back after the bills are listed.
                    Dim FooterBeforeBills() As String = CType(Throw_Total_Footer.Clone(), String())
                    Artrs = QueryS.RunSqlQueryReturn(MastSQLcmd, 1)
                    While Not Artrs.EOF
                        ' References whose rounded balance is zero are skipped. MoveNext must run
                        ' before Continue, or the loop would read the same record forever.
                        If FGCV(Artrs.Fields("Pending").Value, CompanyS.CurrencyDecimalPlace) = 0 Then
                            Artrs.MoveNext()
                            Continue While
                        End If

                        FieldName(0) = ""
                        FieldName(1) = ""
                        FieldName(2) = ""
                        FieldName(3) = ""
                        FieldName(4) = ""
                        FieldName(5) = ""
                        FieldName(6) = ""
                        FieldName(7) = ""
                        FieldName(8) = ""
                        FieldName(9) = ""
                        ' A bill row leaves the Account and Mobile cells blank, so it reads as a
                        ' child of the account row above it.
                        UpIDt = 0
                        FieldName(UpIDt) = ""
                        UpIDt = UpIDt + 1
                        If ReportFilters(8) = "Y" Then
                            FieldName(UpIDt) = ""
                            UpIDt = UpIDt + 1
                        End If
                        If ReportFilters(10) = "Y" Then
                            FieldName(UpIDt) = Artrs.Fields("refno").Value
                            UpIDt = UpIDt + 1

                            ' The shown date and the age use the same basis as the account row, so
                            ' a bill appears under the same slab it was counted in above.
                            If ReportFilters(3) = "B" Then DueDate = CDate(Artrs.Fields("dated").Value) Else DueDate = CDate(Artrs.Fields("Duedate").Value)

                            FieldName(UpIDt) = Format((DueDate), "dd-MM-yyyy")
                            UpIDt = UpIDt + 1
                        End If
                        ' The Total cell of a bill row stays blank; the account row already shows
                        ' the total.
                        FieldName(UpIDt) = ""
                        UpIDt = UpIDt + 1
                        ' DueDate was just set from this record, because this loop runs only in
                        ' bill-wise mode.
                        NoOfDaysDiff = DateDiff(DateInterval.Day, DueDate, CDate(ReportFilters(6)))
                        ' Unlike the account loop, every slab column here has its own test and
                        ' UpIDt always moves on. With ranges that do not overlap, at most one cell
                        ' gets the amount and the others stay blank.
                        If AppGlobals.NoOfSlab = 1 Then
                            If NoOfDaysDiff >= FieldValue(0) And NoOfDaysDiff <= FieldValue(1) Then
                                FieldName(UpIDt) = FGCV(Artrs.Fields("Pending").Value, CompanyS.CurrencyDecimalPlace)
                                If Len(Trim(Throw_Total_Footer(UpIDt))) = 0 Then Throw_Total_Footer(UpIDt) = 0
                                ' These footer additions are temporary; the copy taken before the
                                ' loop is restored after it.
                                Throw_Total_Footer(UpIDt) = FGCV(Throw_Total_Footer(UpIDt) + CDbl(Artrs.Fields("Pending").Value), CompanyS.CurrencyDecimalPlace)
                            End If
                            UpIDt = UpIDt + 1
                            If NoOfDaysDiff >= FieldValue(1) + 1 Then
                                FieldName(UpIDt) = FGCV(Artrs.Fields("Pending").Value, CompanyS.CurrencyDecimalPlace)
                                If Len(Trim(Throw_Total_Footer(UpIDt))) = 0 Then Throw_Total_Footer(UpIDt) = 0
                                Throw_Total_Footer(UpIDt) = FGCV(Throw_Total_Footer(UpIDt) + CDbl(Artrs.Fields("Pending").Value), CompanyS.CurrencyDecimalPlace)
                            End If
                            UpIDt = UpIDt + 1

                        ElseIf AppGlobals.NoOfSlab = 2 Then
                            If NoOfDaysDiff >= FieldValue(0) And NoOfDaysDiff <= FieldValue(1) Then
                                FieldName(UpIDt) = FGCV(Artrs.Fields("Pending").Value, CompanyS.CurrencyDecimalPlace)
                                If Len(Trim(Throw_Total_Footer(UpIDt))) = 0 Then Throw_Total_Footer(UpIDt) = 0
                                Throw_Total_Footer(UpIDt) = FGCV(Throw_Total_Footer(UpIDt) + CDbl(Artrs.Fields("Pending").Value), CompanyS.CurrencyDecimalPlace)
                            End If
                            UpIDt = UpIDt + 1
                            If NoOfDaysDiff >= FieldValue(2) And NoOfDaysDiff <= FieldValue(3) Then
                                FieldName(UpIDt) = FGCV(Artrs.Fields("Pending").Value, CompanyS.CurrencyDecimalPlace)
                                If Len(Trim(Throw_Total_Footer(UpIDt))) = 0 Then Throw_Total_Footer(UpIDt) = 0
                                Throw_Total_Footer(UpIDt) = FGCV(Throw_Total_Footer(UpIDt) + CDbl(Artrs.Fields("Pending").Value), CompanyS.CurrencyDecimalPlace)
                            End If
                            UpIDt = UpIDt + 1
                            If NoOfDaysDiff >= FieldValue(3) + 1 Then
                                FieldName(UpIDt) = FGCV(Artrs.Fields("Pending").Value, CompanyS.CurrencyDecimalPlace)
                                If Len(Trim(Throw_Total_Footer(UpIDt))) = 0 Then Throw_Total_Footer(UpIDt) = 0
                                Throw_Total_Footer(UpIDt) = FGCV(Throw_Total_Footer(UpIDt) + CDbl(Artrs.Fields("Pending").Value), CompanyS.CurrencyDecimalPlace)
                            End If
                            UpIDt = UpIDt + 1

                        ElseIf AppGlobals.NoOfSlab = 3 Then
                            If NoOfDaysDiff >= FieldValue(0) And NoOfDaysDiff <= FieldValue(1) Then
                                FieldName(UpIDt) = FGCV(Artrs.Fields("Pending").Value, CompanyS.CurrencyDecimalPlace)
                                If Len(Trim(Throw_Total_Footer(UpIDt))) = 0 Then Throw_Total_Footer(UpIDt) = 0
                                Throw_Total_Footer(UpIDt) = FGCV(Throw_Total_Footer(UpIDt) + CDbl(Artrs.Fields("Pending").Value), CompanyS.CurrencyDecimalPlace)
                            End If
                            UpIDt = UpIDt + 1
                            If NoOfDaysDiff >= FieldValue(2) And NoOfDaysDiff <= FieldValue(3) Then
                                FieldName(UpIDt) = FGCV(Artrs.Fields("Pending").Value, CompanyS.CurrencyDecimalPlace)
                                If Len(Trim(Throw_Total_Footer(UpIDt))) = 0 Then Throw_Total_Footer(UpIDt) = 0
                                Throw_Total_Footer(UpIDt) = FGCV(Throw_Total_Footer(UpIDt) + CDbl(Artrs.Fields("Pending").Value), CompanyS.CurrencyDecimalPlace)
                            End If
                            UpIDt = UpIDt + 1
                            If NoOfDaysDiff >= FieldValue(4) And NoOfDaysDiff <= FieldValue(5) Then
                                FieldName(UpIDt) = FGCV(Artrs.Fields("Pending").Value, CompanyS.CurrencyDecimalPlace)
                                If Len(Trim(Throw_Total_Footer(UpIDt))) = 0 Then Throw_Total_Footer(UpIDt) = 0
                                Throw_Total_Footer(UpIDt) = FGCV(Throw_Total_Footer(UpIDt) + CDbl(Artrs.Fields("Pending").Value), CompanyS.CurrencyDecimalPlace)
                            End If
                            UpIDt = UpIDt + 1
                            If NoOfDaysDiff >= FieldValue(5) + 1 Then
                                FieldName(UpIDt) = FGCV(Artrs.Fields("Pending").Value, CompanyS.CurrencyDecimalPlace)
                                If Len(Trim(Throw_Total_Footer(UpIDt))) = 0 Then Throw_Total_Footer(UpIDt) = 0
                                Throw_Total_Footer(UpIDt) = FGCV(Throw_Total_Footer(UpIDt) + CDbl(Artrs.Fields("Pending").Value), CompanyS.CurrencyDecimalPlace)
                            End If
                            UpIDt = UpIDt + 1

                        ElseIf AppGlobals.NoOfSlab = 4 Then
                            If NoOfDaysDiff >= FieldValue(0) And NoOfDaysDiff <= FieldValue(1) Then
                                FieldName(UpIDt) = FGCV(Artrs.Fields("Pending").Value, CompanyS.CurrencyDecimalPlace)
                                If Len(Trim(Throw_Total_Footer(UpIDt))) = 0 Then Throw_Total_Footer(UpIDt) = 0
                                Throw_Total_Footer(UpIDt) = FGCV(Throw_Total_Footer(UpIDt) + CDbl(Artrs.Fields("Pending").Value), CompanyS.CurrencyDecimalPlace)
                            End If
                            UpIDt = UpIDt + 1
                            If NoOfDaysDiff >= FieldValue(2) And NoOfDaysDiff <= FieldValue(3) Then
                                FieldName(UpIDt) = FGCV(Artrs.Fields("Pending").Value, CompanyS.CurrencyDecimalPlace)
                                If Len(Trim(Throw_Total_Footer(UpIDt))) = 0 Then Throw_Total_Footer(UpIDt) = 0
                                Throw_Total_Footer(UpIDt) = FGCV(Throw_Total_Footer(UpIDt) + CDbl(Artrs.Fields("Pending").Value), CompanyS.CurrencyDecimalPlace)
                            End If
                            UpIDt = UpIDt + 1
                            If NoOfDaysDiff >= FieldValue(4) And NoOfDaysDiff <= FieldValue(5) Then
                                FieldName(UpIDt) = FGCV(Artrs.Fields("Pending").Value, CompanyS.CurrencyDecimalPlace)
                                If Len(Trim(Throw_Total_Footer(UpIDt))) = 0 Then Throw_Total_Footer(UpIDt) = 0
                                Throw_Total_Footer(UpIDt) = FGCV(Throw_Total_Footer(UpIDt) + CDbl(Artrs.Fields("Pending").Value), CompanyS.CurrencyDecimalPlace)
                            End If
                            UpIDt = UpIDt + 1
                            If NoOfDaysDiff >= FieldValue(6) And NoOfDaysDiff <= FieldValue(7) Then
                                FieldName(UpIDt) = FGCV(Artrs.Fields("Pending").Value, CompanyS.CurrencyDecimalPlace)
                                If Len(Trim(Throw_Total_Footer(UpIDt))) = 0 Then Throw_Total_Footer(UpIDt) = 0
                                Throw_Total_Footer(UpIDt) = FGCV(Throw_Total_Footer(UpIDt) + CDbl(Artrs.Fields("Pending").Value), CompanyS.CurrencyDecimalPlace)
                            End If
                            UpIDt = UpIDt + 1
                            If NoOfDaysDiff >= FieldValue(7) + 1 Then
                                FieldName(UpIDt) = FGCV(Artrs.Fields("Pending").Value, CompanyS.CurrencyDecimalPlace)
                                If Len(Trim(Throw_Total_Footer(UpIDt))) = 0 Then Throw_Total_Footer(UpIDt) = 0
                                Throw_Total_Footer(UpIDt) = FGCV(Throw_Total_Footer(UpIDt) + CDbl(Artrs.Fields("Pending").Value), CompanyS.CurrencyDecimalPlace)
                            End If
                            UpIDt = UpIDt + 1

                        ElseIf AppGlobals.NoOfSlab = 5 Then
                            If NoOfDaysDiff >= FieldValue(0) And NoOfDaysDiff <= FieldValue(1) Then
                                FieldName(UpIDt) = FGCV(Artrs.Fields("Pending").Value, CompanyS.CurrencyDecimalPlace)
                                If Len(Trim(Throw_Total_Footer(UpIDt))) = 0 Then Throw_Total_Footer(UpIDt) = 0
                                Throw_Total_Footer(UpIDt) = FGCV(Throw_Total_Footer(UpIDt) + CDbl(Artrs.Fields("Pending").Value), CompanyS.CurrencyDecimalPlace)
                            End If
                            UpIDt = UpIDt + 1
                            If NoOfDaysDiff >= FieldValue(2) And NoOfDaysDiff <= FieldValue(3) Then
                                FieldName(UpIDt) = FGCV(Artrs.Fields("Pending").Value, CompanyS.CurrencyDecimalPlace)
                                If Len(Trim(Throw_Total_Footer(UpIDt))) = 0 Then Throw_Total_Footer(UpIDt) = 0
                                Throw_Total_Footer(UpIDt) = FGCV(Throw_Total_Footer(UpIDt) + CDbl(Artrs.Fields("Pending").Value), CompanyS.CurrencyDecimalPlace)
                            End If
                            UpIDt = UpIDt + 1
                            If NoOfDaysDiff >= FieldValue(4) And NoOfDaysDiff <= FieldValue(5) Then
                                FieldName(UpIDt) = FGCV(Artrs.Fields("Pending").Value, CompanyS.CurrencyDecimalPlace)
                                If Len(Trim(Throw_Total_Footer(UpIDt))) = 0 Then Throw_Total_Footer(UpIDt) = 0
                                Throw_Total_Footer(UpIDt) = FGCV(Throw_Total_Footer(UpIDt) + CDbl(Artrs.Fields("Pending").Value), CompanyS.CurrencyDecimalPlace)
                            End If
                            UpIDt = UpIDt + 1
                            If NoOfDaysDiff >= FieldValue(6) And NoOfDaysDiff <= FieldValue(7) Then
                                FieldName(UpIDt) = FGCV(Artrs.Fields("Pending").Value, CompanyS.CurrencyDecimalPlace)
                                If Len(Trim(Throw_Total_Footer(UpIDt))) = 0 Then Throw_Total_Footer(UpIDt) = 0
                                Throw_Total_Footer(UpIDt) = FGCV(Throw_Total_Footer(UpIDt) + CDbl(Artrs.Fields("Pending").Value), CompanyS.CurrencyDecimalPlace)
                            End If
                            UpIDt = UpIDt + 1
                            If NoOfDaysDiff >= FieldValue(8) And NoOfDaysDiff <= FieldValue(9) Then
                                FieldName(UpIDt) = FGCV(Artrs.Fields("Pending").Value, CompanyS.CurrencyDecimalPlace)
                                If Len(Trim(Throw_Total_Footer(UpIDt))) = 0 Then Throw_Total_Footer(UpIDt) = 0
                                Throw_Total_Footer(UpIDt) = FGCV(Throw_Total_Footer(UpIDt) + CDbl(Artrs.Fields("Pending").Value), CompanyS.CurrencyDecimalPlace)
                            End If
                            UpIDt = UpIDt + 1
                            If NoOfDaysDiff >= FieldValue(9) + 1 Then
                                FieldName(UpIDt) = FGCV(Artrs.Fields("Pending").Value, CompanyS.CurrencyDecimalPlace)
                                If Len(Trim(Throw_Total_Footer(UpIDt))) = 0 Then Throw_Total_Footer(UpIDt) = 0
                                Throw_Total_Footer(UpIDt) = FGCV(Throw_Total_Footer(UpIDt) + CDbl(Artrs.Fields("Pending").Value), CompanyS.CurrencyDecimalPlace)
                            End If
                            UpIDt = UpIDt + 1
                        End If
                        ' AddListViewItems gets the row cells, the reference's vchcode and its
                        ' mastercode.
                        AddListViewItems(MastList, FieldName, Artrs.Fields("Vchcode").Value, 1, 1, 1, Artrs.Fields("mastercode").Value)

                        ' A blue row is then added for the same reference, tagged with the
                        ' BillReferenceDetails handler, the party name and the reference number.
                        Dim Mitm2 As ListViewItem = New ListViewItem(FieldName)
                        Mitm2.ForeColor = Color.Blue
                        Mitm2.Tag = "BillReferenceDetails" & ";" & "N" & ";" & Artrs.Fields("name").Value & ";" & Artrs.Fields("refno").Value & ";" & "N" & ";"
                        MastList.Items.Add(Mitm2)

                        Artrs.MoveNext()
                    End While
                    ' The bill rows repeat the account row's amounts, so the footer goes back to the
                    ' totals it held before them.
                    Array.Copy(FooterBeforeBills, Throw_Total_Footer, FooterBeforeBills.Length)
                    ' After each account's bills, a fully blank row is added as a separator before
                    ' the next account.
                    FieldName(0) = ""
                    FieldName(1) = ""
                    FieldName(2) = ""
                    FieldName(3) = ""
                    FieldName(4) = ""
                    FieldName(5) = ""
                    FieldName(6) = ""
                    FieldName(7) = ""
                    FieldName(8) = ""
                    FieldName(9) = ""

                    Dim Mitm As ListViewItem = New ListViewItem(FieldName)
                    MastList.Items.Add(Mitm)
                End If
            End If
            ' The next account is read even when the current one added no row, so the progress
            ' count keeps moving.
            Mastrs.MoveNext()
        End While

        ' Ends the update started before the account loop, and the list is drawn once with all
        ' rows.
        MastList.EndUpdate()
        ' Both flags are set when the build finishes, whether all accounts were done or the loop
        ' stopped on reportAbort. The progress bar is hidden either way.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()

    End Sub

End Class
