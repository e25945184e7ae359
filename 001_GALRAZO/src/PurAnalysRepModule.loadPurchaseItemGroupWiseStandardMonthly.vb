' Builds a purchase report in a ListView with one row per item group and, for each of the twelve
' months starting at the books-from date, the quantity and optionally the amount, followed by
' yearly totals. The group list comes from master1 and one aggregate query per group runs against
' tran2. Each result row is bucketed into a month by comparing its month number with the twelve
' numbers worked out up front. The row values are also added into the shared Throw_Total_Footer
' array, so footer totals build up across groups. The AppGlobals flags reportAbort and
' tmpentercnt, together with the ByRef ReportReload, decide whether a call exits early and when an
' in-progress load stops.
Imports ADODB

Partial Public Class PurAnalysRepModule

    ''' <summary>
    ''' ReportFilters is read by position: 0 is "Y" to restrict to the master named in 1, 2 is "ALL"
    ''' or "GROUP", 3 is the group name, 4 is "Y" to show groups with no data, 5 is "Y" to add
    ''' amount columns, and 6 and 7 are only copied into each row's Tag. ReportReload is ByRef, so
    ''' setting it here is visible to the caller on the next call.
    ''' </summary>
    Sub loadPurchaseItemGroupWiseStandardMonthly(ByRef LableHading As Label, ByRef PrgressBar As System.Windows.Forms.ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim tmpI As Long

        ' ReportReload is set True further down, so a second call made while the refresh box is
        ' checked lands here and only sets the flags and hides the progress bar, without
        ' rebuilding the grid.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            System.Windows.Forms.Application.DoEvents()
            Exit Sub
        End If

        ' Marks the report as loaded so that the next call with RefreshReport checked takes the
        ' early exit above.
        ReportReload = True
        LableHading.Text = "Item Group Wise Purchase Analysis (Monthly)"
        ' Items and columns are both cleared because the column set depends on ReportFilters(5)
        ' and on the books-from month, so it can differ from the previous run.
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()

        ' Clears the header and footer labels and the shared footer totals before any new values
        ' are added into Throw_Total_Footer.
        Call gridinitializebg(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        ' Both arrays are declared with 13 slots, but only indexes 0 to 11 are filled. Index k
        ' holds the month that is k months after the books-from date.
        Dim SelectedMonths(12) As Object
        Dim SelectedMonthsNumber(12) As Object
        Dim bfrom As DateTime = AppGlobals.Comp_BooksFrom
        ' The loop wraps around the year. For example, with books from 1 April, I1=0 gives "Apr"
        ' and 4, I1=8 gives "Dec" and 12, and I1=11 gives "Mar" and 3. The header uses the first
        ' three letters of the full month name.
        For I1 = 0 To 11
            SelectedMonths(I1) = Mid(MonthName(Month(DateAdd(DateInterval.Month, I1, bfrom)), False), 1, 3)
            SelectedMonthsNumber(I1) = Month(DateAdd(DateInterval.Month, I1, bfrom))
        Next


        ' Column order has to match the order in which masterrow is filled below. With amounts on
        ' there are 27 columns: name at 0, month k quantity at 2k+1 and amount at 2k+2, total
        ' quantity at 25 and total amount at 26. With amounts off there are 14 columns: name,
        ' twelve quantities and the total.
        MastList.Columns.Add("Item Group Name", 180, HorizontalAlignment.Left)
        MastList.Columns.Add(SelectedMonths(0) & " Qty.", 70, HorizontalAlignment.Right)
        If ReportFilters(5) = "Y" Then MastList.Columns.Add(" Amount ", 70, HorizontalAlignment.Right)
        MastList.Columns.Add(SelectedMonths(1) & " Qty.", 70, HorizontalAlignment.Right)
        If ReportFilters(5) = "Y" Then MastList.Columns.Add(" Amount ", 70, HorizontalAlignment.Right)
        MastList.Columns.Add(SelectedMonths(2) & " Qty.", 70, HorizontalAlignment.Right)
        If ReportFilters(5) = "Y" Then MastList.Columns.Add(" Amount ", 70, HorizontalAlignment.Right)
        MastList.Columns.Add(SelectedMonths(3) & " Qty.", 70, HorizontalAlignment.Right)
        If ReportFilters(5) = "Y" Then MastList.Columns.Add(" Amount ", 70, HorizontalAlignment.Right)
        MastList.Columns.Add(SelectedMonths(4) & " Qty.", 70, HorizontalAlignment.Right)
        If ReportFilters(5) = "Y" Then MastList.Columns.Add(" Amount ", 70, HorizontalAlignment.Right)
        MastList.Columns.Add(SelectedMonths(5) & " Qty.", 70, HorizontalAlignment.Right)
        If ReportFilters(5) = "Y" Then MastList.Columns.Add(" Amount ", 70, HorizontalAlignment.Right)
        MastList.Columns.Add(SelectedMonths(6) & " Qty.", 70, HorizontalAlignment.Right)
        If ReportFilters(5) = "Y" Then MastList.Columns.Add(" Amount ", 70, HorizontalAlignment.Right)
        MastList.Columns.Add(SelectedMonths(7) & " Qty.", 70, HorizontalAlignment.Right)
        If ReportFilters(5) = "Y" Then MastList.Columns.Add(" Amount ", 70, HorizontalAlignment.Right)
        MastList.Columns.Add(SelectedMonths(8) & " Qty.", 70, HorizontalAlignment.Right)
        If ReportFilters(5) = "Y" Then MastList.Columns.Add(" Amount ", 70, HorizontalAlignment.Right)
        MastList.Columns.Add(SelectedMonths(9) & " Qty.", 70, HorizontalAlignment.Right)
        If ReportFilters(5) = "Y" Then MastList.Columns.Add(" Amount ", 70, HorizontalAlignment.Right)
        MastList.Columns.Add(SelectedMonths(10) & " Qty.", 70, HorizontalAlignment.Right)
        If ReportFilters(5) = "Y" Then MastList.Columns.Add(" Amount ", 70, HorizontalAlignment.Right)
        MastList.Columns.Add(SelectedMonths(11) & " Qty.", 70, HorizontalAlignment.Right)
        If ReportFilters(5) = "Y" Then MastList.Columns.Add(" Amount ", 70, HorizontalAlignment.Right)
        ' The last column pair holds the sum over all twelve buckets, taken from the unrounded
        ' query values rather than from the rounded monthly cells.
        MastList.Columns.Add("Total Qty.", 70, HorizontalAlignment.Right)
        If ReportFilters(5) = "Y" Then MastList.Columns.Add(" Amount ", 70, HorizontalAlignment.Right)

        mygrid(MastList)

        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True

        ' BeginUpdate holds off repainting until EndUpdate. Every path that leaves after this
        ' point, including the abort exit inside the loop, calls EndUpdate.
        MastList.BeginUpdate()
        ' Column layout settings are applied under this report key, after all columns have been
        ' added.
        gridheadersetting("PurchaseItemGroupWiseStandardMonthly", MastList)

        ' One row buffer is reused for every group. Only indexes 0 to 26 are written for data, and
        ' the clearing in the loop stops an earlier group's text from carrying over.
        Dim masterrow(100) As String
        Dim mastSelected As New ListViewItem


        Call gridinitializebg(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        ' The same two scope values decide both this header text and which groups the master query
        ' below returns.
        If ReportFilters(2) = "ALL" Then
            Lbl_Header4.Text = "ALL Groups , MC : " & ReportFilters(1)
        ElseIf ReportFilters(2) = "GROUP" Then
            Lbl_Header4.Text = "Group Name : " & ReportFilters(3) & " MC : " & ReportFilters(1)
        End If
        Lbl_Header5.Text = "Monthly"
        Dim mSql As String


        ' mastertype 5 selects the item-group masters. In GROUP mode the chosen name is turned
        ' into its code, so exactly that one group is reported.
        If ReportFilters(2) = "ALL" Then
            mSql = "select code , name from master1 where mastertype=5 order by name"
        ElseIf ReportFilters(2) = "GROUP" Then
            mSql = "select code , name from master1 where mastertype=5 and code = " & MasterData.MasterName2Code(ReportFilters(3), 5, 0) & " order by name"
        End If

        Dim mPrimaryRs As New ADODB.Recordset
        ' tmpI counts the groups processed, starting at 1, and drives the progress bar.
        mPrimaryRs = QueryExecutor.RunSqlQueryReturn(mSql, 1)
        tmpI = 1

        Dim masterchk As Integer = 0
        Dim reportrowexists As Boolean = False

        ' For each group an aggregate query is run, its monthly rows are bucketed, a list row is
        ' built if the inclusion rule passes, and the footer totals are updated.
        Do While mPrimaryRs.EOF = False
            ' The end of this method sets reportAbort True, so a caller must clear it before the
            ' next load. Otherwise the loop stops at the first group, and the grid is left with
            ' columns but no rows.
            If AppGlobals.reportAbort Then mPrimaryRs.Close() : MastList.EndUpdate() : PrgressBar.Visible = False : Exit Sub
            ' This gives the percentage of groups done. With 4 groups the bar moves through 25,
            ' 50, 75 and 100.
            PrgressBar.Value = CInt((tmpI / mPrimaryRs.RecordCount) * 100)
            tmpI = tmpI + 1

            Dim mSql1 As String
            ' The inner select produces month, quantity and amount totals, and the outer select
            ' wraps it so that rows with a zero quantity sum can be dropped.
            mSql1 = "select * from ( select "
            ' When Model equals "Acc_Model", the quoted interval form DatePart('m',...) is used,
            ' as in Access SQL. Otherwise the bare M form is used. The month is read later through
            ' Fields(0), by position, so the column alias does not matter.
            If Model = "Acc_Model" Then
                mSql1 = mSql1 & " DatePart('m',dated)"
            Else
                mSql1 = mSql1 & " DatePart(M,dated) as month"
            End If
            ' altqty and subqty are selected but never read. Only qty and amt feed the report.
            mSql1 = mSql1 & " ,sum(v145) as qty,sum(v146) as altqty ,sum(v147) as subqty,sum(v151) as amt from tran2"

            ' Only transactions whose mastercode1 is an item whose parentgrp is the current
            ' group's code are counted. The vchtype and trantype values are fixed here, and there
            ' is no date-range condition.
            mSql1 = mSql1 & " where vchtype=2 and trantype=1 and mastercode1 in (select code from master1 where parentgrp = " & mPrimaryRs.Fields("code").Value & ")  "

            ' With filter 0 set to "Y", the name in filter 1 is converted to a code of master type
            ' 11 and used to restrict mastercode2.
            If ReportFilters(0) = "Y" Then mSql1 = mSql1 & " and mastercode2 in (" & MasterData.MasterName2Code(ReportFilters(1), 11, 0) & ")"

            ' The grouping is by month and also by v4, so one month can return several rows. The
            ' bucketing loop adds all of them into the same month.
            If Model = "Acc_Model" Then
                mSql1 = mSql1 & " group by DatePart('m',dated)   ,v4 "
            Else
                mSql1 = mSql1 & " group by DatePart(M,dated)   ,v4 "
            End If


            ' A row whose quantity sums to zero is dropped whole, so its amount never reaches the
            ' amount columns either.
            mSql1 = mSql1 & " ) as v where v.qty <> 0 "

            Dim mSecondaryRS As New ADODB.Recordset
            mSecondaryRS = QueryExecutor.RunSqlQueryReturn(mSql1, 1)

            ' The bucket variables do not follow the column order directly. Months 0 to 9 use
            ' quantity tM11 to tM20 and amount tM21 to tM30. Month 10 uses tM34 and tM33, and
            ' month 11 uses tM35 and tM32. tM31 and tM36 hold the total quantity and total amount.
            ' All are reset for each group.
            Dim tM11 As Double = 0
            Dim tM12 As Double = 0
            Dim tM13 As Double = 0
            Dim tM14 As Double = 0
            Dim tM15 As Double = 0
            Dim tM16 As Double = 0
            Dim tM17 As Double = 0
            Dim tM18 As Double = 0
            Dim tM19 As Double = 0
            Dim tM20 As Double = 0
            Dim tM21 As Double = 0
            Dim tM22 As Double = 0
            Dim tM23 As Double = 0
            Dim tM24 As Double = 0
            Dim tM25 As Double = 0
            Dim tM26 As Double = 0
            Dim tM27 As Double = 0
            Dim tM28 As Double = 0
            Dim tM29 As Double = 0
            Dim tM30 As Double = 0

            Dim tM31 As Double = 0
            Dim tM32 As Double = 0
            Dim tM33 As Double = 0
            Dim tM34 As Double = 0
            Dim tM35 As Double = 0
            Dim tM36 As Double = 0


            ' An empty result means the group has no qualifying purchases. Such a group is listed,
            ' with zero values, only when ReportFilters(4) is "Y".
            If mSecondaryRS.RecordCount > 0 Then

                Do While mSecondaryRS.EOF = False

                    Dim findval As Object = 0
                    ' Buckets are matched on the month number alone, so rows from the same
                    ' calendar month in different years add into one column. A month value that
                    ' matches none of the twelve is skipped.
                    If mSecondaryRS.Fields(0).Value = SelectedMonthsNumber(0) Then
                        ' Each monthly cell adds the value after rounding it to 2 places, while
                        ' the total adds the raw value. For example, two rows of 1.234 give a
                        ' monthly cell of 2.46 but a total of 2.468, which displays as 2.47.
                        tM11 = tM11 + FormatNumber(mSecondaryRS.Fields("qty").Value, 2)
                        tM31 = tM31 + mSecondaryRS.Fields("qty").Value
                        If ReportFilters(5) = "Y" Then
                            tM21 = tM21 + FormatNumber(mSecondaryRS.Fields("amt").Value, 2)
                            tM36 = tM36 + mSecondaryRS.Fields("amt").Value
                        End If
                    ElseIf mSecondaryRS.Fields(0).Value = SelectedMonthsNumber(1) Then
                        tM12 = tM12 + FormatNumber(mSecondaryRS.Fields("qty").Value, 2)
                        tM31 = tM31 + mSecondaryRS.Fields("qty").Value
                        If ReportFilters(5) = "Y" Then
                            tM22 = tM22 + FormatNumber(mSecondaryRS.Fields("amt").Value, 2)
                            tM36 = tM36 + mSecondaryRS.Fields("amt").Value
                        End If
                    ElseIf mSecondaryRS.Fields(0).Value = SelectedMonthsNumber(2) Then
                        tM13 = tM13 + FormatNumber(mSecondaryRS.Fields("qty").Value, 2)
                        tM31 = tM31 + mSecondaryRS.Fields("qty").Value
                        If ReportFilters(5) = "Y" Then
                            tM23 = tM23 + FormatNumber(mSecondaryRS.Fields("amt").Value, 2)
                            tM36 = tM36 + mSecondaryRS.Fields("amt").Value
                        End If
                    ElseIf mSecondaryRS.Fields(0).Value = SelectedMonthsNumber(3) Then
                        tM14 = tM14 + FormatNumber(mSecondaryRS.Fields("qty").Value, 2)
                        tM31 = tM31 + mSecondaryRS.Fields("qty").Value
                        If ReportFilters(5) = "Y" Then
                            tM24 = tM24 + FormatNumber(mSecondaryRS.Fields("amt").Value, 2)
                            tM36 = tM36 + mSecondaryRS.Fields("amt").Value
                        End If
                    ElseIf mSecondaryRS.Fields(0).Value = SelectedMonthsNumber(4) Then
                        tM15 = tM15 + FormatNumber(mSecondaryRS.Fields("qty").Value, 2)
                        tM31 = tM31 + mSecondaryRS.Fields("qty").Value
                        If ReportFilters(5) = "Y" Then
                            tM25 = tM25 + FormatNumber(mSecondaryRS.Fields("amt").Value, 2)
                            tM36 = tM36 + mSecondaryRS.Fields("amt").Value
                        End If
                    ElseIf mSecondaryRS.Fields(0).Value = SelectedMonthsNumber(5) Then
                        tM16 = tM16 + FormatNumber(mSecondaryRS.Fields("qty").Value, 2)
                        tM31 = tM31 + mSecondaryRS.Fields("qty").Value
                        If ReportFilters(5) = "Y" Then
                            tM26 = tM26 + FormatNumber(mSecondaryRS.Fields("amt").Value, 2)
                            tM36 = tM36 + mSecondaryRS.Fields("amt").Value
                        End If
                    ElseIf mSecondaryRS.Fields(0).Value = SelectedMonthsNumber(6) Then
                        tM17 = tM17 + FormatNumber(mSecondaryRS.Fields("qty").Value, 2)
                        tM31 = tM31 + mSecondaryRS.Fields("qty").Value
                        If ReportFilters(5) = "Y" Then
                            tM27 = tM27 + FormatNumber(mSecondaryRS.Fields("amt").Value, 2)
                            tM36 = tM36 + mSecondaryRS.Fields("amt").Value
                        End If
                    ElseIf mSecondaryRS.Fields(0).Value = SelectedMonthsNumber(7) Then
                        tM18 = tM18 + FormatNumber(mSecondaryRS.Fields("qty").Value, 2)
                        tM31 = tM31 + mSecondaryRS.Fields("qty").Value
                        If ReportFilters(5) = "Y" Then
                            tM28 = tM28 + FormatNumber(mSecondaryRS.Fields("amt").Value, 2)
                            tM36 = tM36 + mSecondaryRS.Fields("amt").Value
                        End If
                    ElseIf mSecondaryRS.Fields(0).Value = SelectedMonthsNumber(8) Then
                        tM19 = tM19 + FormatNumber(mSecondaryRS.Fields("qty").Value, 2)
                        tM31 = tM31 + mSecondaryRS.Fields("qty").Value
                        If ReportFilters(5) = "Y" Then
                            tM29 = tM29 + FormatNumber(mSecondaryRS.Fields("amt").Value, 2)
                            tM36 = tM36 + mSecondaryRS.Fields("amt").Value
                        End If
                    ElseIf mSecondaryRS.Fields(0).Value = SelectedMonthsNumber(9) Then
                        tM20 = tM20 + FormatNumber(mSecondaryRS.Fields("qty").Value, 2)
                        tM31 = tM31 + mSecondaryRS.Fields("qty").Value
                        If ReportFilters(5) = "Y" Then
                            tM30 = tM30 + FormatNumber(mSecondaryRS.Fields("amt").Value, 2)
                            tM36 = tM36 + mSecondaryRS.Fields("amt").Value
                        End If
                    ElseIf mSecondaryRS.Fields(0).Value = SelectedMonthsNumber(10) Then
                        ' Month index 10 stores its quantity in tM34 and its amount in tM33. The
                        ' row-building code below reads them back in that same pairing.
                        tM34 = tM34 + FormatNumber(mSecondaryRS.Fields("qty").Value, 2)
                        tM31 = tM31 + mSecondaryRS.Fields("qty").Value
                        If ReportFilters(5) = "Y" Then
                            tM33 = tM33 + FormatNumber(mSecondaryRS.Fields("amt").Value, 2)
                            tM36 = tM36 + mSecondaryRS.Fields("amt").Value
                        End If
                    ElseIf mSecondaryRS.Fields(0).Value = SelectedMonthsNumber(11) Then
                        tM35 = tM35 + FormatNumber(mSecondaryRS.Fields("qty").Value, 2)
                        tM31 = tM31 + mSecondaryRS.Fields("qty").Value
                        If ReportFilters(5) = "Y" Then
                            tM32 = tM32 + FormatNumber(mSecondaryRS.Fields("amt").Value, 2)
                            tM36 = tM36 + mSecondaryRS.Fields("amt").Value
                        End If
                    End If

                    mSecondaryRS.MoveNext()
                Loop
                ' Any group that reached the loop is listed, even if every row's month matched
                ' none of the buckets.
                reportrowexists = True

            Else
                reportrowexists = False
                If ReportFilters(4) = "Y" Then reportrowexists = True
            End If
            mSecondaryRS.Close()

            ' Indexes 0 to 40 are blanked before each group, which covers every cell written below
            ' in either column layout.
            masterrow(0) = ""
            masterrow(1) = ""
            masterrow(2) = ""
            masterrow(3) = ""
            masterrow(4) = ""
            masterrow(5) = ""
            masterrow(6) = ""
            masterrow(7) = ""
            masterrow(8) = ""
            masterrow(9) = ""
            masterrow(10) = ""
            masterrow(11) = ""
            masterrow(12) = ""
            masterrow(13) = ""
            masterrow(14) = ""
            masterrow(15) = ""
            masterrow(16) = ""
            masterrow(17) = ""
            masterrow(18) = ""
            masterrow(19) = ""
            masterrow(20) = ""
            masterrow(21) = ""
            masterrow(22) = ""
            masterrow(23) = ""
            masterrow(24) = ""
            masterrow(25) = ""
            masterrow(26) = ""
            masterrow(27) = ""
            masterrow(28) = ""
            masterrow(29) = ""
            masterrow(30) = ""
            masterrow(31) = ""
            masterrow(32) = ""
            masterrow(33) = ""
            masterrow(34) = ""
            masterrow(35) = ""
            masterrow(36) = ""
            masterrow(37) = ""
            masterrow(38) = ""
            masterrow(39) = ""

            masterrow(31) = ""
            masterrow(32) = ""
            masterrow(33) = ""
            masterrow(34) = ""
            masterrow(35) = ""
            masterrow(36) = ""
            masterrow(37) = ""
            masterrow(38) = ""
            masterrow(39) = ""
            masterrow(40) = ""


            ' masterchk is both the position in masterrow and the index into Throw_Total_Footer.
            ' Because of this, footer entry n always sums list column n, and index 0 holds the
            ' group name and is never totalled.
            masterchk = 0

            If reportrowexists Then

                ' The group name goes in column 0, and each step after it advances masterchk by
                ' one cell.
                masterrow(masterchk) = mPrimaryRs.Fields("name").Value
                masterchk = masterchk + 1

                ' Every monthly cell follows the same three steps: write the formatted value, turn
                ' a blank footer slot into 0, then add this group's value to that slot and
                ' reformat it to 2 places.
                masterrow(masterchk) = FormatNumber(tM11, 2)
                ' A blank slot would not add as a number, so it is set to 0 first. Slots that
                ' already hold a total from earlier groups keep it.
                If Len(Trim(Throw_Total_Footer(masterchk))) = 0 Then Throw_Total_Footer(masterchk) = 0
                Throw_Total_Footer(masterchk) = FormatNumber(Throw_Total_Footer(masterchk) + tM11, 2)
                masterchk = masterchk + 1

                ' The amount cell is only written when amounts are shown, so masterchk advances by
                ' 2 per month with amounts and by 1 without. This keeps each index in step with
                ' the columns added above.
                If ReportFilters(5) = "Y" Then
                    masterrow(masterchk) = FormatNumber(tM21, 2)
                    If Len(Trim(Throw_Total_Footer(masterchk))) = 0 Then Throw_Total_Footer(masterchk) = 0
                    Throw_Total_Footer(masterchk) = FormatNumber(Throw_Total_Footer(masterchk) + tM21, 2)
                    masterchk = masterchk + 1
                End If

                masterrow(masterchk) = FormatNumber(tM12, 2)
                If Len(Trim(Throw_Total_Footer(masterchk))) = 0 Then Throw_Total_Footer(masterchk) = 0
                Throw_Total_Footer(masterchk) = FormatNumber(Throw_Total_Footer(masterchk) + tM12, 2)
                masterchk = masterchk + 1

                If ReportFilters(5) = "Y" Then
                    masterrow(masterchk) = FormatNumber(tM22, 2)
                    If Len(Trim(Throw_Total_Footer(masterchk))) = 0 Then Throw_Total_Footer(masterchk) = 0
                    Throw_Total_Footer(masterchk) = FormatNumber(Throw_Total_Footer(masterchk) + tM22, 2)
                    masterchk = masterchk + 1
                End If

                masterrow(masterchk) = FormatNumber(tM13, 2)
                If Len(Trim(Throw_Total_Footer(masterchk))) = 0 Then Throw_Total_Footer(masterchk) = 0
                Throw_Total_Footer(masterchk) = FormatNumber(Throw_Total_Footer(masterchk) + tM13, 2)
                masterchk = masterchk + 1

                If ReportFilters(5) = "Y" Then
                    masterrow(masterchk) = FormatNumber(tM23, 2)
                    If Len(Trim(Throw_Total_Footer(masterchk))) = 0 Then Throw_Total_Footer(masterchk) = 0
                    Throw_Total_Footer(masterchk) = FormatNumber(Throw_Total_Footer(masterchk) + tM23, 2)
                    masterchk = masterchk + 1
                End If

                masterrow(masterchk) = FormatNumber(tM14, 2)
                If Len(Trim(Throw_Total_Footer(masterchk))) = 0 Then Throw_Total_Footer(masterchk) = 0
                Throw_Total_Footer(masterchk) = FormatNumber(Throw_Total_Footer(masterchk) + tM14, 2)
                masterchk = masterchk + 1

                If ReportFilters(5) = "Y" Then
                    masterrow(masterchk) = FormatNumber(tM24, 2)
                    If Len(Trim(Throw_Total_Footer(masterchk))) = 0 Then Throw_Total_Footer(masterchk) = 0
                    Throw_Total_Footer(masterchk) = FormatNumber(Throw_Total_Footer(masterchk) + tM24, 2)
                    masterchk = masterchk + 1
                End If

                masterrow(masterchk) = FormatNumber(tM15, 2)
                If Len(Trim(Throw_Total_Footer(masterchk))) = 0 Then Throw_Total_Footer(masterchk) = 0
                Throw_Total_Footer(masterchk) = FormatNumber(Throw_Total_Footer(masterchk) + tM15, 2)
                masterchk = masterchk + 1

                If ReportFilters(5) = "Y" Then
                    masterrow(masterchk) = FormatNumber(tM25, 2)
                    If Len(Trim(Throw_Total_Footer(masterchk))) = 0 Then Throw_Total_Footer(masterchk) = 0
                    Throw_Total_Footer(masterchk) = FormatNumber(Throw_Total_Footer(masterchk) + tM25, 2)
                    masterchk = masterchk + 1
                End If

                masterrow(masterchk) = FormatNumber(tM16, 2)
                If Len(Trim(Throw_Total_Footer(masterchk))) = 0 Then Throw_Total_Footer(masterchk) = 0
                Throw_Total_Footer(masterchk) = FormatNumber(Throw_Total_Footer(masterchk) + tM16, 2)
                masterchk = masterchk + 1

                If ReportFilters(5) = "Y" Then
                    masterrow(masterchk) = FormatNumber(tM26, 2)
                    If Len(Trim(Throw_Total_Footer(masterchk))) = 0 Then Throw_Total_Footer(masterchk) = 0
                    Throw_Total_Footer(masterchk) = FormatNumber(Throw_Total_Footer(masterchk) + tM26, 2)
                    masterchk = masterchk + 1
                End If

                masterrow(masterchk) = FormatNumber(tM17, 2)
                If Len(Trim(Throw_Total_Footer(masterchk))) = 0 Then Throw_Total_Footer(masterchk) = 0
                Throw_Total_Footer(masterchk) = FormatNumber(Throw_Total_Footer(masterchk) + tM17, 2)
                masterchk = masterchk + 1

                If ReportFilters(5) = "Y" Then
                    masterrow(masterchk) = FormatNumber(tM27, 2)
                    If Len(Trim(Throw_Total_Footer(masterchk))) = 0 Then Throw_Total_Footer(masterchk) = 0
                    Throw_Total_Footer(masterchk) = FormatNumber(Throw_Total_Footer(masterchk) + tM27, 2)
                    masterchk = masterchk + 1
                End If

                masterrow(masterchk) = FormatNumber(tM18, 2)
                If Len(Trim(Throw_Total_Footer(masterchk))) = 0 Then Throw_Total_Footer(masterchk) = 0
                Throw_Total_Footer(masterchk) = FormatNumber(Throw_Total_Footer(masterchk) + tM18, 2)
                masterchk = masterchk + 1

                If ReportFilters(5) = "Y" Then
                    masterrow(masterchk) = FormatNumber(tM28, 2)
                    If Len(Trim(Throw_Total_Footer(masterchk))) = 0 Then Throw_Total_Footer(masterchk) = 0
                    Throw_Total_Footer(masterchk) = FormatNumber(Throw_Total_Footer(masterchk) + tM28, 2)
                    masterchk = masterchk + 1
                End If

                masterrow(masterchk) = FormatNumber(tM19, 2)
                If Len(Trim(Throw_Total_Footer(masterchk))) = 0 Then Throw_Total_Footer(masterchk) = 0
                Throw_Total_Footer(masterchk) = FormatNumber(Throw_Total_Footer(masterchk) + tM19, 2)
                masterchk = masterchk + 1

                If ReportFilters(5) = "Y" Then
                    masterrow(masterchk) = FormatNumber(tM29, 2)
                    If Len(Trim(Throw_Total_Footer(masterchk))) = 0 Then Throw_Total_Footer(masterchk) = 0
                    Throw_Total_Footer(masterchk) = FormatNumber(Throw_Total_Footer(masterchk) + tM29, 2)
                    masterchk = masterchk + 1
                End If

                masterrow(masterchk) = FormatNumber(tM20, 2)
                If Len(Trim(Throw_Total_Footer(masterchk))) = 0 Then Throw_Total_Footer(masterchk) = 0
                Throw_Total_Footer(masterchk) = FormatNumber(Throw_Total_Footer(masterchk) + tM20, 2)
                masterchk = masterchk + 1

                If ReportFilters(5) = "Y" Then
                    masterrow(masterchk) = FormatNumber(tM30, 2)
                    If Len(Trim(Throw_Total_Footer(masterchk))) = 0 Then Throw_Total_Footer(masterchk) = 0
                    Throw_Total_Footer(masterchk) = FormatNumber(Throw_Total_Footer(masterchk) + tM30, 2)
                    masterchk = masterchk + 1
                End If

                masterrow(masterchk) = FormatNumber(tM34, 2)
                If Len(Trim(Throw_Total_Footer(masterchk))) = 0 Then Throw_Total_Footer(masterchk) = 0
                Throw_Total_Footer(masterchk) = FormatNumber(Throw_Total_Footer(masterchk) + tM34, 2)
                masterchk = masterchk + 1

                If ReportFilters(5) = "Y" Then
                    masterrow(masterchk) = FormatNumber(tM33, 2)
                    If Len(Trim(Throw_Total_Footer(masterchk))) = 0 Then Throw_Total_Footer(masterchk) = 0
                    Throw_Total_Footer(masterchk) = FormatNumber(Throw_Total_Footer(masterchk) + tM33, 2)
                    masterchk = masterchk + 1
                End If

                masterrow(masterchk) = FormatNumber(tM35, 2)
                If Len(Trim(Throw_Total_Footer(masterchk))) = 0 Then Throw_Total_Footer(masterchk) = 0
                Throw_Total_Footer(masterchk) = FormatNumber(Throw_Total_Footer(masterchk) + tM35, 2)
                masterchk = masterchk + 1

                If ReportFilters(5) = "Y" Then
                    masterrow(masterchk) = FormatNumber(tM32, 2)
                    If Len(Trim(Throw_Total_Footer(masterchk))) = 0 Then Throw_Total_Footer(masterchk) = 0
                    Throw_Total_Footer(masterchk) = FormatNumber(Throw_Total_Footer(masterchk) + tM32, 2)
                    masterchk = masterchk + 1
                End If

                ' The yearly quantity total lands at index 25 with amounts shown, or at 13
                ' without, which matches the "Total Qty." column.
                masterrow(masterchk) = FormatNumber(tM31, 2)
                If Len(Trim(Throw_Total_Footer(masterchk))) = 0 Then Throw_Total_Footer(masterchk) = 0
                Throw_Total_Footer(masterchk) = FormatNumber(Throw_Total_Footer(masterchk) + tM31, 2)
                masterchk = masterchk + 1

                ' The yearly amount total lands at index 26, the last column. Its footer slot
                ' builds up across groups in the same way as the monthly ones.
                If ReportFilters(5) = "Y" Then
                    masterrow(masterchk) = FormatNumber(tM36, 2)
                    If Len(Trim(Throw_Total_Footer(masterchk))) = 0 Then Throw_Total_Footer(masterchk) = 0
                    Throw_Total_Footer(masterchk) = FormatNumber(Throw_Total_Footer(masterchk) + tM36, 2)
                    masterchk = masterchk + 1
                End If

                AddDataToListView(MastList, masterrow, 0, 1, 1, 1, mPrimaryRs.Fields("code").Value)
                mastSelected = New ListViewItem(masterrow)
                ' The Tag copies the filters but fixes the scope to "GROUP" and this group's name,
                ' which is looked up again from its code. The fields are separated by semicolons,
                ' with a trailing semicolon, after the key PurchaseItemGroupWiseStandardMonthly2.
                mastSelected.Tag = "PurchaseItemGroupWiseStandardMonthly2" & ";" & ReportFilters(0) & ";" & ReportFilters(1) & ";" & "GROUP" & ";" & MasterData.MasterCode2Name(mPrimaryRs.Fields("code").Value) & ";" & ReportFilters(4) & ";" & ReportFilters(5) & ";" & ReportFilters(6) & ";" & ReportFilters(7) & ";"
                MastList.Items.Add(mastSelected)

            End If
            ' The cursor advances whether or not a row was added, so skipped groups still count
            ' toward the progress bar.
            mPrimaryRs.MoveNext()

        Loop
        ' The recordset is closed and painting is resumed only after the final group has been
        ' processed.
        mPrimaryRs.Close()
        MastList.EndUpdate()

        ' The same flags as the early exit are set, so that the caller sees the load as finished
        ' and any later loop check treats it as stopped.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        System.Windows.Forms.Application.DoEvents()
    End Sub


End Class
