' Fills a ListView with a payable ageing report. Each account whose aged bills total more than
' zero gets one summary row, optionally followed by one blue row per outstanding reference and a
' blank separator row. Account scope, date range, ageing basis and optional columns come from
' positional entries in ReportFilters, while slab limits, slab count, branch selection and the
' abort flag come from shared state. Each account triggers one bill query for the bucket totals
' and, when reference detail is on, a second query for the per-reference rows. Column totals build
' up in Throw_Total_Footer at the same indexes as the list columns.
Imports System.Windows.Forms
Imports ADODB
Partial Public Class OutStandRepModule
    ''' <summary>
    ''' Every parameter is ByRef, so the caller sees the changes made here to ReportReload and the
    ''' footer array. ReportFilters positions used: 0 scope (ONE, GROUP, CATEGORY, ALL, SELECTED), 1
    ''' group name, 2 account or category name, 3 ageing basis (B bill date, otherwise due date), 4
    ''' and 5 the date range, 6 the as-on date, 7 an SQL expression for the shown name, 8 Y for a
    ''' mobile column, 9 N to limit rows to vouchers with v21 = 0, 10 Y for reference detail rows.
    ''' </summary>
    Sub AgeingPayableAll(ByRef LableHading As Label,
                    ByRef PrgressBar As ProgressBar,
                   ByRef MastList As ListView,
                   ByRef ReportFilters As ArrayList,
                   ByRef Throw_Total_Footer() As String,
                   ByRef Lbl_Header2 As Label,
                   ByRef Lbl_Header3 As Label,
                   ByRef Lbl_Header4 As Label,
                   ByRef Lbl_Header5 As Label,
                   ByRef Lbl_Footer1 As Label,
                   ByRef Lbl_Footer2 As Label,
                   ByRef Lbl_Footer3 As Label,
                   ByRef Lbl_Footer4 As Label,
                   ByRef SelectedMaster() As String,
                   ByRef RefreshReport As CheckBox,
                   ByRef ReportReload As Boolean)
        Dim ReportProgressCount As Long

        ' With auto-refresh checked, a report that has already loaded is not rebuilt; the call
        ' only sets the finish flags, hides the progress bar and returns. The first call with the
        ' box checked falls through and sets ReportReload to True below, so later calls take this
        ' branch until the caller clears that flag.
        If RefreshReport.Checked = True And ReportReload = True Then
            tmpentercnt = True
            reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            Exit Sub
        End If
        '**** set Report Header
        ReportReload = True
        LableHading.Text = "Ageing (Payable)"
        '**** Set List View
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()
        '*****Set Footer
        Call ClearAllFoot(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        '*****End Of Set Footer
        Dim Where3 As String = ""
        If Not ReportBranchName = "ALL" Then
            If ReportBranchGroup = "ONE" Then
                Where3 = Where3 & " and vchcode in (select vchcode from tran1 where seriescode in (" & MultiSeriesField(ReportBranchName, False) & " )) "
            ElseIf ReportBranchGroup = "GROUP" Then
                Where3 = Where3 & " and vchcode in (select vchcode from tran1 where seriescode in (" & MultiSeriesField(ReportBranchName, True) & " )) "
            End If
        End If
        ' ListArray holds one row's cell texts in column order. Its 11 slots fit the widest
        ' layout: Account, Mobile No, Ref No., Date, Total Amt. and six slab columns.
        Dim ListArray(10) As String
        ' ParaValues keeps slab limits in start/end pairs: slab k uses indexes 2k-2 and 2k-1, so
        ' slab 3 runs from ParaValues(4) to ParaValues(5).
        Dim ParaValues(10)
        MastList.Columns.Add("Account", 200, HorizontalAlignment.Left)
        If ReportFilters.Item(8) = "Y" Then
            MastList.Columns.Add("Mobile No", 125, HorizontalAlignment.Left)
        End If

        ' The Ref No. and date columns exist only when reference detail rows are asked for, and
        ' the date header follows the ageing basis in filter 3.
        If ReportFilters.Item(10) = "Y" Then
            MastList.Columns.Add("Ref No.", 70, HorizontalAlignment.Center)
            If ReportFilters.Item(3) = "B" Then
                MastList.Columns.Add("Date", 90, HorizontalAlignment.Left)
            Else
                MastList.Columns.Add("Due Date", 90, HorizontalAlignment.Left)
            End If
        End If

        MastList.Columns.Add("Total Amt.", 100, HorizontalAlignment.Right)
        Dim WhereStr As String = ""

        ParaValues(0) = StartSlab1
        ParaValues(1) = EndSlab1
        ParaValues(2) = StartSlab2
        ParaValues(3) = EndSlab2
        ParaValues(4) = StartSlab3
        ParaValues(5) = EndSlab3
        ParaValues(6) = StartSlab4
        ParaValues(7) = EndSlab4
        ParaValues(8) = StartSlab5
        ParaValues(9) = EndSlab5

        ' Each of the NoOfSlab slabs gets a column, plus one overflow column for anything past the
        ' last end. For example, NoOfSlab = 2 with slabs 0-30 and 31-60 gives the headers (0-30),
        ' (31-60) and (>= 61). A NoOfSlab outside 1 to 5 adds no slab columns at all.
        If NoOfSlab = 1 Then
            MastList.Columns.Add("(" & StartSlab1 & "-" & EndSlab1 & ") Days", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("(>= " & EndSlab1 + 1 & ") Days", 100, HorizontalAlignment.Right)
        ElseIf NoOfSlab = 2 Then
            MastList.Columns.Add("(" & StartSlab1 & "-" & EndSlab1 & ") Days", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("(" & StartSlab2 & "-" & EndSlab2 & ") Days", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("(>= " & EndSlab2 + 1 & ") Days", 100, HorizontalAlignment.Right)
        ElseIf NoOfSlab = 3 Then
            MastList.Columns.Add("(" & StartSlab1 & "-" & EndSlab1 & ") Days", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("(" & StartSlab2 & "-" & EndSlab2 & ") Days", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("(" & StartSlab3 & "-" & EndSlab3 & ") Days", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("(>= " & EndSlab3 + 1 & ") Days", 100, HorizontalAlignment.Right)
        ElseIf NoOfSlab = 4 Then
            MastList.Columns.Add("(" & StartSlab1 & "-" & EndSlab1 & ") Days", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("(" & StartSlab2 & "-" & EndSlab2 & ") Days", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("(" & StartSlab3 & "-" & EndSlab3 & ") Days", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("(" & StartSlab4 & "-" & EndSlab4 & ") Days", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("(>= " & EndSlab4 + 1 & ") Days", 100, HorizontalAlignment.Right)
        ElseIf NoOfSlab = 5 Then
            MastList.Columns.Add("(" & StartSlab1 & "-" & EndSlab1 & ") Days", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("(" & StartSlab2 & "-" & EndSlab2 & ") Days", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("(" & StartSlab3 & "-" & EndSlab3 & ") Days", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("(" & StartSlab4 & "-" & EndSlab4 & ") Days", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("(" & StartSlab5 & "-" & EndSlab5 & ") Days", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("(>= " & EndSlab5 + 1 & ") Days", 100, HorizontalAlignment.Right)
        End If

        ResetListColor(MastList)

        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        EmplyFooter("AgeingPayable", MastList)
        ' The period and as-on labels use the company date routine when its date type matches, and
        ' a fixed dd-MM-yyyy format otherwise.
        If Comp_CompanyDateType = MyDateType Then
            Lbl_Header3.Text = "From : " & MasterDateFrmMDY(ReportFilters.Item(4)) & " To : " & MasterDateFrmMDY(ReportFilters.Item(5))
        Else
            Lbl_Header3.Text = "From : " & Format(CDate(ReportFilters.Item(4)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters.Item(5)), "dd-MM-yyyy")
        End If
        If Comp_CompanyDateType = MyDateType Then
            Lbl_Header5.Text = "Report as on : " & MasterDateFrmMDY(ReportFilters.Item(6))
        Else
            Lbl_Header5.Text = "Report as on : " & Format(CDate(ReportFilters.Item(6)), "dd-MM-yyyy")
        End If
        ' The header names the scope from filter 0: ONE and CATEGORY show filter 2, and GROUP
        ' shows filter 1.
        If ReportFilters.Item(0) = "ONE" Then
            Lbl_Header2.Text = "AccountName : " & ReportFilters.Item(2)
        ElseIf ReportFilters.Item(0) = "GROUP" Then
            Lbl_Header2.Text = "AccountGroup : " & ReportFilters.Item(1)
        ElseIf ReportFilters.Item(0) = "CATEGORY" Then
            Lbl_Header2.Text = "AccountCategory : " & ReportFilters.Item(2)
        ElseIf ReportFilters.Item(0) = "ALL" Then
            Lbl_Header2.Text = "All Accounts "
        ElseIf ReportFilters.Item(0) = "SELECTED" Then
            Lbl_Header2.Text = "Selected"
        End If
        Dim rsMaster As ADODB.Recordset
        Dim FilterListStr As String
        ' FilterListStr is the tail of an equality or IN condition on master1.code, chosen by the
        ' scope in filter 0. SELECTED relies on TempSelectedAccount already holding a list that is
        ' valid inside IN (...).
        If ReportFilters.Item(0) = "ONE" Then
            FilterListStr = " = " & AppGlobals.MasterData.MasterName2Code(ReportFilters.Item(2), 2, 0)
        ElseIf ReportFilters.Item(0) = "GROUP" Then
            FilterListStr = " in (select m1.code from master1 as m1 where m1.parentgrp in ( " & MultiUserField(ReportFilters.Item(1), False) & "-1 )) "
        ElseIf ReportFilters.Item(0) = "ALL" Then
            FilterListStr = " in (select m1.code from master1 as m1 where m1.mastertype=2) "
        ElseIf ReportFilters.Item(0) = "SELECTED" Then
            FilterListStr = " in (" & TempSelectedAccount & ") "
        ElseIf ReportFilters.Item(0) = "CATEGORY" Then
            FilterListStr = " in (select mastercode from mastercategory where catecode=" & AppGlobals.MasterData.MasterName2Code(ReportFilters.Item(2), 101, 0) & ") "
        End If
        Dim qry As String
        ' Accounts come from the parent groups passed to MultiUserField, narrowed by FilterListStr
        ' and sorted by the filter 7 expression, which also becomes PartyName. The name column is
        ' kept for the row tag and t18 for the mobile column.
        qry = "select " & ReportFilters.Item(7) & " as PartyName ,name,code,t18 from master1 where parentgrp in (" & MultiUserField("116, 117", True) & "-1) and   code " & FilterListStr & " order by " & ReportFilters.Item(7) & " "

        rsMaster = New Recordset

        rsMaster = QueryExecutor.RunSqlQueryReturn(qry, 1)

        ' The counter starts at 1 and the bar is set before the counter is incremented. With 4
        ' accounts, the bar therefore shows 25, 50, 75 and 100.
        ReportProgressCount = 1
        ' BeginUpdate holds off repainting until EndUpdate after the loop, so rows added for each
        ' account don't redraw the list one by one.
        MastList.BeginUpdate()
        Dim First As Double, Second As Double, Third As Double, Fourth As Double, Five As Double
        Dim Six As Double, TotalAmount As Double
        Dim Where1 As String = ""
        Dim cnt As Integer
        Do While rsMaster.EOF = False
            ' Bucket totals restart for each account. First to Six take slabs 1 to 5 and the
            ' overflow in order, so with NoOfSlab slabs only the first NoOfSlab + 1 of them can
            ' become non-zero.
            First = 0 : Second = 0 : Third = 0 : Fourth = 0 : Five = 0 : Six = 0
            TotalAmount = 0

            ' reportAbort is checked once per account, so an abort takes effect only between
            ' accounts and leaves the rows already added in the list.
            If reportAbort = True Then
                Exit Do
            End If

            PrgressBar.Value = ReportProgressCount / rsMaster.RecordCount * 100
            ReportProgressCount = ReportProgressCount + 1
            ' Where1 builds the bill query: one row per qualifying masteropening entry of the
            ' account, with Pending computed by a correlated subquery.
            Where1 = " select mastercode,Vchtype,Dated,Duedate "
            ' Pending is the negated sum of amount over every entry of this account that shares
            ' the refcode inside the report date range, so all entries on the same reference are
            ' netted into one figure.
            Where1 = Where1 & " ,(select sum(M.amount*-1) from MasterOpening as M where M.refcode=MasterOpening.Refcode and M.mastercode=masteropening.mastercode "
            Where1 = Where1 & "  and dated >= " & DateDelimit(CDate(ReportFilters.Item(4)), 0, False) & " and dated <= " & DateDelimit(CDate(ReportFilters.Item(5)), 0, False) & " "
            ' When filter 9 is N, the netting keeps only entries whose voucher has v21 = 0 in
            ' tran1, plus entries with vchcode 0.
            If ReportFilters.Item(9) = "N" Then
                Where1 = Where1 & " and (M.vchcode in(select m.vchcode from tran1 as m where m.v21=0) or M.vchcode=0)  "
            End If
            Where1 = Where1 & " ) as Pending "

            ' Only credit-side entries (CreditAmount > 0) with the listed methods start a bill
            ' row, and each such row carries the net Pending of its reference.
            Where1 = Where1 & " from masteropening where mastercode = " & rsMaster.Fields("code").Value & " and method in('new ref.','Adj. Ref.','Append Ref.','Advance') and CreditAmount>0 " & Where3

            If ReportFilters.Item(9) = "N" Then
                Where1 = Where1 & " and (vchcode in (select m.vchcode from tran1 as m where m.v21=0) or vchcode=0) "
            End If

            Where1 = Where1 & "  and dated >= " & DateDelimit(CDate(ReportFilters.Item(4)), 0, False) & " and dated <= " & DateDelimit(CDate(ReportFilters.Item(5)), 0, False) & " "


            ' In due-date mode, bills not yet due on the as-on date are dropped. In bill-date mode
            ' no such limit is added, and every bill in the date range is aged from its own date.
            If ReportFilters.Item(3) = "D" Then
                Where1 = Where1 & " and duedate <= " & DateDelimit(CDate(ReportFilters.Item(6)), 0, False) & "  "
            Else
                Where1 = Where1 & " "
            End If

            Dim rsBill As Recordset = New Recordset
            rsBill = QueryExecutor.RunSqlQueryReturn(Where1, 1)
            Dim DefaultDate As Date
            Dim OutStandingDays As Object = 0
            Do While rsBill.EOF = False
                ' The ageing base follows filter 3: B uses the bill date, and any other value uses
                ' the due date.
                If ReportFilters.Item(3) = "B" Then
                    DefaultDate = CDate(rsBill.Fields("dated").Value)
                Else
                    DefaultDate = CDate(rsBill.Fields("Duedate").Value)
                End If
                ' Days outstanding are counted from the base date to the as-on date. For example,
                ' a bill dated 1 March aged as on 15 April gives 45 days.
                OutStandingDays = DateDiff(DateInterval.Day, DefaultDate, ReportFilters.Item(6))
                ' Each bill's rounded Pending goes into the first slab whose start-end range holds
                ' its day count, or into the overflow bucket when the count is past the last end.
                ' Counts that match no range, such as negative days or gaps between slabs, are
                ' added nowhere. With slabs 0-30 and 31-60, for example, 45 days goes to Second
                ' and 75 days goes to Third.
                If NoOfSlab = 1 Then
                    If OutStandingDays >= (ParaValues(0)) And OutStandingDays <= (ParaValues(1)) Then
                        First = First + RoundNumTo(rsBill.Fields("Pending").Value, ActiveComp.CurrencyDecimalPlace)
                    ElseIf OutStandingDays >= (ParaValues(1) + 1) Then
                        Second = Second + RoundNumTo(rsBill.Fields("Pending").Value, ActiveComp.CurrencyDecimalPlace)
                    End If
                ElseIf NoOfSlab = 2 Then
                    If OutStandingDays >= (ParaValues(0)) And OutStandingDays <= (ParaValues(1)) Then
                        First = First + RoundNumTo(rsBill.Fields("Pending").Value, ActiveComp.CurrencyDecimalPlace)
                    ElseIf OutStandingDays >= (ParaValues(2)) And OutStandingDays <= (ParaValues(3)) Then
                        Second = Second + RoundNumTo(rsBill.Fields("Pending").Value, ActiveComp.CurrencyDecimalPlace)
                    ElseIf OutStandingDays >= (ParaValues(3) + 1) Then
                        Third = Third + RoundNumTo(rsBill.Fields("Pending").Value, ActiveComp.CurrencyDecimalPlace)
                    End If
                ElseIf NoOfSlab = 3 Then
                    If OutStandingDays >= (ParaValues(0)) And OutStandingDays <= (ParaValues(1)) Then
                        First = First + RoundNumTo(rsBill.Fields("Pending").Value, ActiveComp.CurrencyDecimalPlace)
                    ElseIf OutStandingDays >= (ParaValues(2)) And OutStandingDays <= (ParaValues(3)) Then
                        Second = Second + RoundNumTo(rsBill.Fields("Pending").Value, ActiveComp.CurrencyDecimalPlace)
                    ElseIf OutStandingDays >= (ParaValues(4)) And OutStandingDays <= (ParaValues(5)) Then
                        Third = Third + RoundNumTo(rsBill.Fields("Pending").Value, ActiveComp.CurrencyDecimalPlace)
                    ElseIf OutStandingDays >= (ParaValues(5) + 1) Then
                        Fourth = Fourth + RoundNumTo(rsBill.Fields("Pending").Value, ActiveComp.CurrencyDecimalPlace)
                    End If
                ElseIf NoOfSlab = 4 Then
                    If OutStandingDays >= (ParaValues(0)) And OutStandingDays <= (ParaValues(1)) Then
                        First = First + RoundNumTo(rsBill.Fields("Pending").Value, ActiveComp.CurrencyDecimalPlace)
                    ElseIf OutStandingDays >= (ParaValues(2)) And OutStandingDays <= (ParaValues(3)) Then
                        Second = Second + RoundNumTo(rsBill.Fields("Pending").Value, ActiveComp.CurrencyDecimalPlace)
                    ElseIf OutStandingDays >= (ParaValues(4)) And OutStandingDays <= (ParaValues(5)) Then
                        Third = Third + RoundNumTo(rsBill.Fields("Pending").Value, ActiveComp.CurrencyDecimalPlace)
                    ElseIf OutStandingDays >= (ParaValues(6)) And OutStandingDays <= (ParaValues(7)) Then
                        Fourth = Fourth + RoundNumTo(rsBill.Fields("Pending").Value, ActiveComp.CurrencyDecimalPlace)
                    ElseIf OutStandingDays >= (ParaValues(7) + 1) Then
                        Five = Five + RoundNumTo(rsBill.Fields("Pending").Value, ActiveComp.CurrencyDecimalPlace)
                    End If

                ElseIf NoOfSlab = 5 Then
                    If OutStandingDays >= (ParaValues(0)) And OutStandingDays <= (ParaValues(1)) Then
                        First = First + RoundNumTo(rsBill.Fields("Pending").Value, ActiveComp.CurrencyDecimalPlace)
                    ElseIf OutStandingDays >= (ParaValues(2)) And OutStandingDays <= (ParaValues(3)) Then
                        Second = Second + RoundNumTo(rsBill.Fields("Pending").Value, ActiveComp.CurrencyDecimalPlace)
                    ElseIf OutStandingDays >= (ParaValues(4)) And OutStandingDays <= (ParaValues(5)) Then
                        Third = Third + RoundNumTo(rsBill.Fields("Pending").Value, ActiveComp.CurrencyDecimalPlace)
                    ElseIf OutStandingDays >= (ParaValues(6)) And OutStandingDays <= (ParaValues(7)) Then
                        Fourth = Fourth + RoundNumTo(rsBill.Fields("Pending").Value, ActiveComp.CurrencyDecimalPlace)
                    ElseIf OutStandingDays >= (ParaValues(8)) And OutStandingDays <= (ParaValues(9)) Then
                        Five = Five + RoundNumTo(rsBill.Fields("Pending").Value, ActiveComp.CurrencyDecimalPlace)
                    ElseIf OutStandingDays >= (ParaValues(9) + 1) Then
                        Six = Six + RoundNumTo(rsBill.Fields("Pending").Value, ActiveComp.CurrencyDecimalPlace)
                    End If
                End If
                Call AddToListWithCode(MastList, ListArray, 0, 1, 1, 1, rsBill.Fields("mastercode").Value)
                rsBill.MoveNext()
            Loop

            ListArray(0) = "" : ListArray(1) = "" : ListArray(2) = ""
            ListArray(3) = "" : ListArray(4) = "" : ListArray(5) = ""
            ListArray(6) = "" : ListArray(7) = "" : ListArray(8) = ""

            ' TotalAmount is the sum of all buckets, so amounts that fell into no slab are missing
            ' from the total too. An account whose total is zero or negative gets neither a
            ' summary row nor detail rows.
            TotalAmount = First + Second + Third + Fourth + Five + Six
            If TotalAmount > 0 Then
                cnt = 0
                ' cnt walks the columns in the same order they were added above. Each value
                ' therefore lands under its own header, and Throw_Total_Footer(cnt) collects the
                ' running total for that same column.
                ListArray(cnt) = rsMaster.Fields("PartyName").Value
                cnt = cnt + 1
                If ReportFilters.Item(8) = "Y" Then
                    ListArray(cnt) = rsMaster.Fields("t18").Value
                    cnt = cnt + 1
                End If
                If ReportFilters.Item(10) = "Y" Then
                    ' The Ref No. and date cells stay blank on the summary row.
                    ListArray(cnt) = "" : cnt = cnt + 1
                    ListArray(cnt) = "" : cnt = cnt + 1
                End If
                ListArray(cnt) = RoundNumTo(TotalAmount, ActiveComp.CurrencyDecimalPlace)
                ' A blank footer cell is set to 0 before the addition, so the first account's
                ' amount starts the sum. Each addition is rounded to the currency decimals.
                If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then Throw_Total_Footer(cnt) = 0
                Throw_Total_Footer(cnt) = RoundNumTo(Throw_Total_Footer(cnt) + TotalAmount, ActiveComp.CurrencyDecimalPlace)
                cnt = cnt + 1
                ' The slab cells mirror the header layout: the first NoOfSlab buckets each get
                ' their own column, and the last column sums all later buckets. With NoOfSlab = 3,
                ' for example, the fourth slab column shows Fourth + Five + Six.
                If NoOfSlab = 1 Then
                    ListArray(cnt) = RoundNumTo(First, ActiveComp.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then Throw_Total_Footer(cnt) = 0
                    Throw_Total_Footer(cnt) = RoundNumTo(Throw_Total_Footer(cnt) + First, ActiveComp.CurrencyDecimalPlace)
                    cnt = cnt + 1
                    ListArray(cnt) = RoundNumTo(Second + Third + Fourth + Five + Six, ActiveComp.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then Throw_Total_Footer(cnt) = 0
                    Throw_Total_Footer(cnt) = RoundNumTo(Throw_Total_Footer(cnt) + (Second + Third + Fourth + Five + Six), ActiveComp.CurrencyDecimalPlace)
                    cnt = cnt + 1
                ElseIf NoOfSlab = 2 Then
                    ListArray(cnt) = RoundNumTo(First, ActiveComp.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then Throw_Total_Footer(cnt) = 0
                    Throw_Total_Footer(cnt) = RoundNumTo(Throw_Total_Footer(cnt) + First, ActiveComp.CurrencyDecimalPlace)
                    cnt = cnt + 1
                    ListArray(cnt) = RoundNumTo(Second, ActiveComp.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then Throw_Total_Footer(cnt) = 0
                    Throw_Total_Footer(cnt) = RoundNumTo(Throw_Total_Footer(cnt) + Second, ActiveComp.CurrencyDecimalPlace)
                    cnt = cnt + 1
                    ListArray(cnt) = RoundNumTo(Third + Fourth + Five + Six, ActiveComp.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then Throw_Total_Footer(cnt) = 0
                    Throw_Total_Footer(cnt) = RoundNumTo(Throw_Total_Footer(cnt) + ((Third + Fourth + Five + Six)), ActiveComp.CurrencyDecimalPlace)
                    cnt = cnt + 1
                ElseIf NoOfSlab = 3 Then
                    ListArray(cnt) = RoundNumTo(First, ActiveComp.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then Throw_Total_Footer(cnt) = 0
                    Throw_Total_Footer(cnt) = RoundNumTo(Throw_Total_Footer(cnt) + First, ActiveComp.CurrencyDecimalPlace)
                    cnt = cnt + 1
                    ListArray(cnt) = RoundNumTo(Second, ActiveComp.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then Throw_Total_Footer(cnt) = 0
                    Throw_Total_Footer(cnt) = RoundNumTo(Throw_Total_Footer(cnt) + Second, ActiveComp.CurrencyDecimalPlace)
                    cnt = cnt + 1
                    ListArray(cnt) = RoundNumTo(Third, ActiveComp.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then Throw_Total_Footer(cnt) = 0
                    Throw_Total_Footer(cnt) = RoundNumTo(Throw_Total_Footer(cnt) + Third, ActiveComp.CurrencyDecimalPlace)
                    cnt = cnt + 1
                    ListArray(cnt) = RoundNumTo(Fourth + Five + Six, ActiveComp.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then Throw_Total_Footer(cnt) = 0
                    Throw_Total_Footer(cnt) = RoundNumTo(Throw_Total_Footer(cnt) + ((Fourth + Five + Six)), ActiveComp.CurrencyDecimalPlace)
                    cnt = cnt + 1
                ElseIf NoOfSlab = 4 Then
                    ListArray(cnt) = RoundNumTo(First, ActiveComp.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then Throw_Total_Footer(cnt) = 0
                    Throw_Total_Footer(cnt) = RoundNumTo(Throw_Total_Footer(cnt) + First, ActiveComp.CurrencyDecimalPlace)
                    cnt = cnt + 1
                    ListArray(cnt) = RoundNumTo(Second, ActiveComp.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then Throw_Total_Footer(cnt) = 0
                    Throw_Total_Footer(cnt) = RoundNumTo(Throw_Total_Footer(cnt) + Second, ActiveComp.CurrencyDecimalPlace)
                    cnt = cnt + 1
                    ListArray(cnt) = RoundNumTo(Third, ActiveComp.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then Throw_Total_Footer(cnt) = 0
                    Throw_Total_Footer(cnt) = RoundNumTo(Throw_Total_Footer(cnt) + Third, ActiveComp.CurrencyDecimalPlace)
                    cnt = cnt + 1
                    ListArray(cnt) = RoundNumTo(Fourth, ActiveComp.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then Throw_Total_Footer(cnt) = 0
                    Throw_Total_Footer(cnt) = RoundNumTo(Throw_Total_Footer(cnt) + Fourth, ActiveComp.CurrencyDecimalPlace)
                    cnt = cnt + 1
                    ListArray(cnt) = RoundNumTo(Five + Six, ActiveComp.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then Throw_Total_Footer(cnt) = 0
                    Throw_Total_Footer(cnt) = RoundNumTo(Throw_Total_Footer(cnt) + ((Five + Six)), ActiveComp.CurrencyDecimalPlace)
                    cnt = cnt + 1
                ElseIf NoOfSlab = 5 Then
                    ListArray(cnt) = RoundNumTo(First, ActiveComp.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then Throw_Total_Footer(cnt) = 0
                    Throw_Total_Footer(cnt) = RoundNumTo(Throw_Total_Footer(cnt) + First, ActiveComp.CurrencyDecimalPlace)
                    cnt = cnt + 1
                    ListArray(cnt) = RoundNumTo(Second, ActiveComp.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then Throw_Total_Footer(cnt) = 0
                    Throw_Total_Footer(cnt) = RoundNumTo(Throw_Total_Footer(cnt) + Second, ActiveComp.CurrencyDecimalPlace)
                    cnt = cnt + 1
                    ListArray(cnt) = RoundNumTo(Third, ActiveComp.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then Throw_Total_Footer(cnt) = 0
                    Throw_Total_Footer(cnt) = RoundNumTo(Throw_Total_Footer(cnt) + Third, ActiveComp.CurrencyDecimalPlace)
                    cnt = cnt + 1
                    ListArray(cnt) = RoundNumTo(Fourth, ActiveComp.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then Throw_Total_Footer(cnt) = 0
                    Throw_Total_Footer(cnt) = RoundNumTo(Throw_Total_Footer(cnt) + Fourth, ActiveComp.CurrencyDecimalPlace)
                    cnt = cnt + 1
                    ListArray(cnt) = RoundNumTo(Five, ActiveComp.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then Throw_Total_Footer(cnt) = 0
                    Throw_Total_Footer(cnt) = RoundNumTo(Throw_Total_Footer(cnt) + Five, ActiveComp.CurrencyDecimalPlace)
                    cnt = cnt + 1
                    ListArray(cnt) = RoundNumTo(Six, ActiveComp.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then Throw_Total_Footer(cnt) = 0
                    Throw_Total_Footer(cnt) = RoundNumTo(Throw_Total_Footer(cnt) + Six, ActiveComp.CurrencyDecimalPlace)
                    cnt = cnt + 1
                End If
                Dim ford As New ListViewItem(ListArray)
                ' The tag packs the account name and filters 3 to 8 into a semicolon-separated
                ' string, which is stored on the summary row.
                ford.Tag = "OnEnterAgeingPayable;" & rsMaster.Fields("name").Value & ";" & ReportFilters.Item(3) & ";" & ReportFilters.Item(4) & ";" & ReportFilters.Item(5) & ";" & ReportFilters.Item(6) & ";" & ReportFilters.Item(7) & ";" & ReportFilters.Item(8) & ";"
                MastList.Items.Add(ford)
                Dim rspro As ADODB.Recordset
                ' Reference detail rows come from a second query for this account, so that each
                ' outstanding reference gets its own line under the summary row.
                If ReportFilters.Item(10) = "Y" Then
                    Dim Where2, qrypro1, qrypro2, qrypro3 As String
                    Dim DefaultDate1 As Date
                    qrypro1 = "select mastercode,vchcode,vchtype,refno,dated,duedate,creditamount,(select name from master1 as m where m.code=masteropening.mastercode) as name,(select seriescode from tran1 where vchcode=masteropening.vchcode) as seri"
                    ' Unlike the summary query, this Pending also matches refno and has no date or
                    ' v21 condition inside the subquery, so it nets every entry of the reference
                    ' regardless of date.
                    qrypro2 = ",(select sum(m.amount*-1) from masteropening as m where m.refno=masteropening.refno and m.mastercode=masteropening.mastercode and m.refcode=masteropening.refcode) as pending"
                    qrypro3 = " from masteropening where CreditAmount>0 and method in('new ref.','Adj. Ref.','Append Ref.','Advance') and mastercode=" & rsMaster.Fields("code").Value & " " & Where3
                    Where2 = qrypro1 & qrypro2 & qrypro3 & "  and dated >= " & DateDelimit(CDate(ReportFilters.Item(4)), 0, False) & " and dated <= " & DateDelimit(CDate(ReportFilters.Item(5)), 0, False) & "" & ""
                    ' The outer filters match the summary query: the v21 limit applies when filter
                    ' 9 is N, and the due-date cut-off applies when filter 3 is D.
                    If ReportFilters.Item(9) = "N" Then Where2 = Where2 & " and (vchcode in (select m.vchcode from tran1 as m where m.v21=0) or vchcode=0) "
                    If ReportFilters.Item(3) = "D" Then Where2 = Where2 & " and duedate <= " & DateDelimit(CDate(ReportFilters.Item(6)), 0, False) & "  "
                    ' Detail rows come out in bill date order, with ties broken by voucher code.
                    Where2 = Where2 & " order by dated,vchcode"
                    rspro = New ADODB.Recordset
                    rspro = QueryExecutor.RunSqlQueryReturn(Where2, 1)
                    Do While rspro.EOF = False
                        ' A reference whose Pending rounds to zero at currency precision is
                        ' skipped, so fully settled references produce no line.
                        If RoundNumTo(rspro.Fields("Pending").Value, ActiveComp.CurrencyDecimalPlace) = 0 Then
                            '***** DO NOT SHOW Detail ZERO AMOUNT BALANCE
                        Else
                            ' Slots 0 to 9 are cleared for each detail row because only the
                            ' matching slab cell gets filled; the other cells must stay blank
                            ' rather than keep the previous row's values.
                            ListArray(0) = "" : ListArray(1) = "" : ListArray(2) = ""
                            ListArray(3) = "" : ListArray(4) = "" : ListArray(5) = ""
                            ListArray(6) = "" : ListArray(7) = "" : ListArray(8) = "" : ListArray(9) = ""
                            cnt = 0
                            ListArray(cnt) = "" : cnt = cnt + 1
                            If ReportFilters.Item(8) = "Y" Then
                                ListArray(cnt) = "" : cnt = cnt + 1
                            End If
                            If ReportFilters.Item(10) = "Y" Then
                                ' This block runs only when filter 10 is Y, so the reference and
                                ' date cells are always filled and DefaultDate1 is always set
                                ' before the ageing below.
                                ListArray(cnt) = rspro.Fields("refno").Value : cnt = cnt + 1
                                If ReportFilters.Item(3) = "B" Then
                                    DefaultDate1 = CDate(rspro.Fields("dated").Value)
                                Else
                                    DefaultDate1 = CDate(rspro.Fields("Duedate").Value)
                                End If
                                ListArray(cnt) = Format(DefaultDate1, "dd-MM-yyyy") : cnt = cnt + 1
                            End If
                            ' The Total Amt. cell is left blank on detail rows.
                            ListArray(cnt) = "" : cnt = cnt + 1
                            ' The day count is worked out as in the summary, from the shown date
                            ' to the as-on date.
                            OutStandingDays = DateDiff(DateInterval.Day, DefaultDate1, ReportFilters.Item(6))

                            ' Each slab column is visited in turn and cnt always advances, so at
                            ' most one cell gets the amount and the rest stay blank. With slabs
                            ' 0-30 and 31-60, for example, a 40-day reference fills only the
                            ' second slab column.
                            If NoOfSlab = 1 Then
                                If OutStandingDays >= (ParaValues(0)) And OutStandingDays <= (ParaValues(1)) Then
                                    ListArray(cnt) = RoundNumTo(rspro.Fields("Pending").Value, ActiveComp.CurrencyDecimalPlace)
                                End If
                                cnt = cnt + 1
                                If OutStandingDays >= (ParaValues(1) + 1) Then
                                    ListArray(cnt) = RoundNumTo(rspro.Fields("Pending").Value, ActiveComp.CurrencyDecimalPlace)
                                End If
                                cnt = cnt + 1
                            ElseIf NoOfSlab = 2 Then
                                If OutStandingDays >= (ParaValues(0)) And OutStandingDays <= (ParaValues(1)) Then
                                    ListArray(cnt) = RoundNumTo(rspro.Fields("Pending").Value, ActiveComp.CurrencyDecimalPlace)
                                End If
                                cnt = cnt + 1
                                If OutStandingDays >= (ParaValues(2)) And OutStandingDays <= (ParaValues(3)) Then
                                    ListArray(cnt) = RoundNumTo(rspro.Fields("Pending").Value, ActiveComp.CurrencyDecimalPlace)
                                End If
                                cnt = cnt + 1
                                If OutStandingDays >= (ParaValues(3) + 1) Then
                                    ListArray(cnt) = RoundNumTo(rspro.Fields("Pending").Value, ActiveComp.CurrencyDecimalPlace)
                                End If
                                cnt = cnt + 1
                            ElseIf NoOfSlab = 3 Then
                                If OutStandingDays >= (ParaValues(0)) And OutStandingDays <= (ParaValues(1)) Then
                                    ListArray(cnt) = RoundNumTo(rspro.Fields("Pending").Value, ActiveComp.CurrencyDecimalPlace)
                                End If
                                cnt = cnt + 1
                                If OutStandingDays >= (ParaValues(2)) And OutStandingDays <= (ParaValues(3)) Then
                                    ListArray(cnt) = RoundNumTo(rspro.Fields("Pending").Value, ActiveComp.CurrencyDecimalPlace)
                                End If
                                cnt = cnt + 1
                                If OutStandingDays >= (ParaValues(4)) And OutStandingDays <= (ParaValues(5)) Then
                                    ListArray(cnt) = RoundNumTo(rspro.Fields("Pending").Value, ActiveComp.CurrencyDecimalPlace)
                                End If
                                cnt = cnt + 1
                                If OutStandingDays >= (ParaValues(5) + 1) Then
                                    ListArray(cnt) = RoundNumTo(rspro.Fields("Pending").Value, ActiveComp.CurrencyDecimalPlace)
                                End If
                                cnt = cnt + 1
                            ElseIf NoOfSlab = 4 Then
                                If OutStandingDays >= (ParaValues(0)) And OutStandingDays <= (ParaValues(1)) Then
                                    ListArray(cnt) = RoundNumTo(rspro.Fields("Pending").Value, ActiveComp.CurrencyDecimalPlace)
                                End If
                                cnt = cnt + 1
                                If OutStandingDays >= (ParaValues(2)) And OutStandingDays <= (ParaValues(3)) Then
                                    ListArray(cnt) = RoundNumTo(rspro.Fields("Pending").Value, ActiveComp.CurrencyDecimalPlace)
                                End If
                                cnt = cnt + 1
                                If OutStandingDays >= (ParaValues(4)) And OutStandingDays <= (ParaValues(5)) Then
                                    ListArray(cnt) = RoundNumTo(rspro.Fields("Pending").Value, ActiveComp.CurrencyDecimalPlace)
                                End If
                                cnt = cnt + 1
                                If OutStandingDays >= (ParaValues(6)) And OutStandingDays <= (ParaValues(7)) Then
                                    ListArray(cnt) = RoundNumTo(rspro.Fields("Pending").Value, ActiveComp.CurrencyDecimalPlace)
                                End If
                                cnt = cnt + 1
                                If OutStandingDays >= (ParaValues(7) + 1) Then
                                    ListArray(cnt) = RoundNumTo(rspro.Fields("Pending").Value, ActiveComp.CurrencyDecimalPlace)
                                End If
                                cnt = cnt + 1
                            ElseIf NoOfSlab = 5 Then
                                If OutStandingDays >= (ParaValues(0)) And OutStandingDays <= (ParaValues(1)) Then
                                    ListArray(cnt) = RoundNumTo(rspro.Fields("Pending").Value, ActiveComp.CurrencyDecimalPlace)
                                End If
                                cnt = cnt + 1
                                If OutStandingDays >= (ParaValues(2)) And OutStandingDays <= (ParaValues(3)) Then
                                    ListArray(cnt) = RoundNumTo(rspro.Fields("Pending").Value, ActiveComp.CurrencyDecimalPlace)
                                End If
                                cnt = cnt + 1
                                If OutStandingDays >= (ParaValues(4)) And OutStandingDays <= (ParaValues(5)) Then
                                    ListArray(cnt) = RoundNumTo(rspro.Fields("Pending").Value, ActiveComp.CurrencyDecimalPlace)
                                End If
                                cnt = cnt + 1
                                If OutStandingDays >= (ParaValues(6)) And OutStandingDays <= (ParaValues(7)) Then
                                    ListArray(cnt) = RoundNumTo(rspro.Fields("Pending").Value, ActiveComp.CurrencyDecimalPlace)
                                End If
                                cnt = cnt + 1
                                If OutStandingDays >= (ParaValues(8)) And OutStandingDays <= (ParaValues(9)) Then
                                    ListArray(cnt) = RoundNumTo(rspro.Fields("Pending").Value, ActiveComp.CurrencyDecimalPlace)
                                End If
                                cnt = cnt + 1
                                If OutStandingDays >= (ParaValues(9) + 1) Then
                                    ListArray(cnt) = RoundNumTo(rspro.Fields("Pending").Value, ActiveComp.CurrencyDecimalPlace)
                                End If
                                cnt = cnt + 1
                            End If

                            Call AddToListWithCode(MastList, ListArray, rspro.Fields("Vchcode").Value, 1, 1, 1, rspro.Fields("masterCode").Value)

                            ford = New ListViewItem(ListArray)
                            ford.ForeColor = Color.Blue
                            ' Detail rows are drawn in blue and tagged with the account name and
                            ' reference number in a semicolon-separated string.
                            ford.Tag = "BillReferenceDetails;N;" & rspro.Fields("name").Value & ";" & rspro.Fields("refno").Value & ";N;"
                            MastList.Items.Add(ford)
                        End If
                        rspro.MoveNext()
                    Loop
                    ' After the references, an all-blank row separates this account's block from
                    ' the next one.
                    ListArray(0) = "" : ListArray(1) = "" : ListArray(2) = ""
                    ListArray(3) = "" : ListArray(4) = "" : ListArray(5) = ""
                    ListArray(6) = "" : ListArray(7) = "" : ListArray(8) = "" : ListArray(9) = ""
                    ford = New ListViewItem(ListArray)
                    MastList.Items.Add(ford)
                End If
            End If
            rsMaster.MoveNext()
        Loop
        MastList.EndUpdate()
        ' Both flags are set when the build finishes. Because the loop stops as soon as
        ' reportAbort is True, the caller must reset it before the next build.
        tmpentercnt = True
        reportAbort = True
        PrgressBar.Visible = False
        ' DoEvents lets the form repaint the hidden bar and the finished list before control
        ' returns.
        Application.DoEvents()
        Exit Sub

    End Sub

End Class
