' Fills a ListView with a quarterly report, titled as a purchase analysis, with one row per item
' group (master1 rows with mastertype 5), showing quantity and optionally amount for each quarter
' plus a total. The twelve months from the company's books-from date are first mapped to four
' quarters. For each group, a query sums tran2 lines by calendar month, and the loop folds those
' months into the quarter buckets. Column totals build up across rows in the caller's
' Throw_Total_Footer array, stored as formatted text. ReportReload and the Den1Ledger flags
' reportAbort and tmpentercnt link this run to the caller: a set abort flag stops the loop between
' groups, and both normal exits set the flags and hide the progress bar.
Imports ADODB
Imports DenReportModule
Partial Public Class PurAnalysRepModule


    ''' <summary>
    ''' ReportFilters is read by position. Index 0 "Y" turns on the MC filter, whose name is at
    ''' index 1. Index 3 "Y" adds the amount columns. Index 4 "Y" keeps groups that have no rows.
    ''' Indexes 2 and 5 are only copied into each row's Tag.
    ''' </summary>
    Public Sub loadPurchaseItemGroupWiseStandardQuarterly(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)

        ' Per-group accumulators. They are reset before each group's query, so values never carry
        ' over from one row to the next.
        Dim Q1Qty As Double
        Dim Q2Qty As Double
        Dim Q3Qty As Double
        Dim Q4Qty As Double
        Dim Q1Amt As Double
        Dim Q2Amt As Double
        Dim Q3Amt As Double
        Dim Q4Amt As Double
        Dim TotalQty As Double
        Dim TotalAmt As Double


        ' Index t holds the month that falls t months after the books-from date. Only slots 0 to
        ' 11 are used.
        Dim monthTitles(12) As Object
        Dim monthno(12) As Object

        Dim GridString() As String
        Dim i As Integer


        Dim ListItem As ListViewItem
        Dim MasterListRs As ADODB.Recordset
        Dim ListQuery As String

        Dim qs As String
        Dim MRs As ADODB.Recordset

        Dim PickItemRec As Boolean

        Dim t As Integer

        ' When a refresh is requested while a reload is already flagged, the method sets the same
        ' flags as the normal finish and returns without rebuilding the list.
        If RefreshReport.Checked And ReportReload = True Then
            den21net.Den1Ledger.tmpentercnt = True
            den21net.Den1Ledger.reportAbort = True
            PrgressBar.Visible = False
            System.Windows.Forms.Application.DoEvents()
            Exit Sub
        End If

        ' Set before any work, so a second call with RefreshReport checked takes the early exit
        ' above.
        ReportReload = True

        LableHading.Text = "Item Group Wise Purchase Analysis (Quaterly)"

        MastList.Items.Clear()
        MastList.Refresh()
        MastList.Columns.Clear()
        den21net.ClearLabels(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        ' c building list of all months bargin with booksfrom date
        Dim MonDate As Date
        MonDate = (den21net.Den1Ledger.Comp_BooksFrom)

        ' For example, if books start in April, monthno becomes 4,5,6,7,8,9,10,11,12,1,2,3. Q1 is
        ' then April to June and Q4 is January to March.
        For t = 0 To 11
            monthTitles(t) = Mid(MonthName(Month(DateAdd(DateInterval.Month, CDbl(t), MonDate))), 1, 3)
            monthno(t) = Month(DateAdd(DateInterval.Month, CDbl(t), MonDate))
        Next

        ' Column order here must match the order GridString is filled below. Each amount column
        ' exists only when ReportFilters(3) is "Y".
        MastList.Columns.Add("Group Name", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("Q1 Qty.", 100, HorizontalAlignment.Right)
        If ReportFilters(3) = "Y" Then MastList.Columns.Add("Amt.", 100, HorizontalAlignment.Right)
        MastList.Columns.Add("Q2 Qty.", 100, HorizontalAlignment.Right)
        If ReportFilters(3) = "Y" Then MastList.Columns.Add("Amt.", 100, HorizontalAlignment.Right)
        MastList.Columns.Add("Q3 Qty.", 100, HorizontalAlignment.Right)
        If ReportFilters(3) = "Y" Then MastList.Columns.Add("Amt.", 100, HorizontalAlignment.Right)
        MastList.Columns.Add("Q4 Qty.", 100, HorizontalAlignment.Right)
        If ReportFilters(3) = "Y" Then MastList.Columns.Add("Amt.", 100, HorizontalAlignment.Right)
        MastList.Columns.Add("Total Qty.", 100, HorizontalAlignment.Right)
        If ReportFilters(3) = "Y" Then MastList.Columns.Add("Total Amt ", 100, HorizontalAlignment.Right)

        den21net.setReportTitleFont(MastList)

        MastList.View = View.Details
        MastList.GridLines = True
        ' Paired with EndUpdate on both the abort path and the normal finish, so the list never
        ' stays frozen.
        MastList.BeginUpdate()
        MastList.FullRowSelect = True

        den21net.General_Report_Format_Settings("PurchaseItemGroupWiseStandardQuarterly", MastList)

        ' This gives slots 0 to 12, enough for the widest row (name, eight quarter cells, two
        ' totals). Slots left unused stay blank.
        ReDim GridString(12)
        ListItem = New ListViewItem


        den21net.ClearLabels(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        If ReportFilters(0) = "Y" Then
            Lbl_Header2.Text = "All Groups , MC : " & ReportFilters(1)
        Else
            Lbl_Header2.Text = "All Groups , All MC "
        End If
        Lbl_Header5.Text = "Quarterly"

        qs = "select code, name from master1 where mastertype=5 order by name"
        MRs = New ADODB.Recordset
        MRs = DenGlobals.DenTran.RunSqlQueryReturn(qs, 1)

        den21net.MasterCount = 1
        i = 0
        PickItemRec = False

        ' Runs once per group, in name order. Each group becomes at most one list row.
        While Not MRs.EOF

            ' The abort flag is checked only here, between groups, so a query already running is
            ' allowed to finish first.
            If den21net.Den1Ledger.reportAbort = True Then
                MastList.EndUpdate()
                PrgressBar.Visible = False
                MRs.Close()
                Exit Sub
            End If

            ' MasterCount starts at 1 and is read before it is incremented. With 4 groups the bar
            ' shows 25, 50, 75 and then 100.
            PrgressBar.Value = (den21net.MasterCount / MRs.RecordCount) * 100
            den21net.MasterCount = den21net.MasterCount + 1

            ' The Access branch leaves the month column without an alias. That is why the loop
            ' below reads the month as Fields(0) and not by name.
            ListQuery = "select * from ( select"
            If DenConfig.DatabaseModel = "Acc_Model" Then
                ListQuery = ListQuery & " DatePart('m',dated)"
            Else
                ListQuery = ListQuery & " DatePart(M,dated) as month"
            End If

            ListQuery = ListQuery & ",sum(v145) as qty,sum(v146) as altqty ,sum(v147) as subqty,sum(v151) as amt from tran2"
            ' The query covers every item whose parent group is this group's code. It has no date
            ' condition, so rows from different years that share a month number land in the same
            ' quarter.
            ListQuery = ListQuery & " where vchtype=2 and trantype=1 and mastercode1 in (select code from master1 where parentgrp = " & MRs.Fields("code").Value & ") "


            If ReportFilters(0) = "Y" Then
                ListQuery = ListQuery & " and mastercode2 in (" & CStr(DenGlobals.MasterService.MasterName2Code(CStr(ReportFilters(1)), 11, 0)) & ")"
            End If

            ' Grouping by v4 as well as month can return several rows for the same month. The loop
            ' adds all of them into that month's quarter.
            If DenConfig.DatabaseModel = "Acc_Model" Then
                ListQuery = ListQuery & " group by DatePart('m',dated)  ,v4 "
            Else
                ListQuery = ListQuery & " group by DatePart(M,dated)   ,v4 "
            End If
            ListQuery = ListQuery & " ) as v "

            MasterListRs = New ADODB.Recordset
            MasterListRs = DenGlobals.DenTran.RunSqlQueryReturn(ListQuery, 1)
            Q1Qty = 0
            Q2Qty = 0
            Q3Qty = 0
            Q4Qty = 0
            Q1Amt = 0
            Q2Amt = 0
            Q3Amt = 0
            Q4Amt = 0
            TotalQty = 0
            TotalAmt = 0

            ' If the group has rows it is always shown. If it has none, it is shown with zeros
            ' only when ReportFilters(4) is "Y".
            If MasterListRs.RecordCount > 0 Then
                Do While Not MasterListRs.EOF()
                    ' Each month 1 to 12 appears exactly once in monthno(0..11), so every row's
                    ' month matches exactly one of the four branches. The total columns get the
                    ' same values as the matching quarter.
                    If MasterListRs.Fields(0).Value = monthno(0) Or MasterListRs.Fields(0).Value = monthno(1) Or MasterListRs.Fields(0).Value = monthno(2) Then
                        Q1Qty = Q1Qty + MasterListRs.Fields("qty").Value
                        TotalQty = TotalQty + MasterListRs.Fields("qty").Value
                        Q1Amt = Q1Amt + MasterListRs.Fields("amt").Value
                        TotalAmt = TotalAmt + MasterListRs.Fields("amt").Value
                    ElseIf MasterListRs.Fields(0).Value = monthno(3) Or MasterListRs.Fields(0).Value = monthno(4) Or MasterListRs.Fields(0).Value = monthno(5) Then
                        Q2Qty = Q2Qty + MasterListRs.Fields("qty").Value
                        TotalQty = TotalQty + MasterListRs.Fields("qty").Value
                        Q2Amt = Q2Amt + MasterListRs.Fields("amt").Value
                        TotalAmt = TotalAmt + MasterListRs.Fields("amt").Value
                    ElseIf MasterListRs.Fields(0).Value = monthno(6) Or MasterListRs.Fields(0).Value = monthno(7) Or MasterListRs.Fields(0).Value = monthno(8) Then
                        Q3Qty = Q3Qty + MasterListRs.Fields("qty").Value
                        TotalQty = TotalQty + MasterListRs.Fields("qty").Value
                        Q3Amt = Q3Amt + MasterListRs.Fields("amt").Value
                        TotalAmt = TotalAmt + MasterListRs.Fields("amt").Value
                    ElseIf MasterListRs.Fields(0).Value = monthno(9) Or MasterListRs.Fields(0).Value = monthno(10) Or MasterListRs.Fields(0).Value = monthno(11) Then
                        Q4Qty = Q4Qty + MasterListRs.Fields("qty").Value
                        TotalQty = TotalQty + MasterListRs.Fields("qty").Value
                        Q4Amt = Q4Amt + MasterListRs.Fields("amt").Value
                        TotalAmt = TotalAmt + MasterListRs.Fields("amt").Value
                    End If

                    MasterListRs.MoveNext()
                Loop
                PickItemRec = True
            Else
                PickItemRec = False
                If ReportFilters(4) = "Y" Then PickItemRec = True
            End If
            MasterListRs.Close()


            ' GridString is reused for every row, so the cells are blanked first. Otherwise a
            ' shown row could keep values from the previous group.
            GridString(0) = ""
            GridString(1) = ""
            GridString(2) = ""
            GridString(3) = ""
            GridString(4) = ""
            GridString(5) = ""
            GridString(6) = ""
            GridString(7) = ""
            GridString(8) = ""
            GridString(9) = ""
            GridString(10) = ""
            GridString(11) = ""

            i = 0
            ' The counter i advances only for columns that exist. It therefore gives both the cell
            ' position and the matching footer slot.
            If PickItemRec Then
                GridString(i) = MRs.Fields("name").Value
                i = i + 1

                GridString(i) = DenFormat.ToIndianFormat(Q1Qty, 2)
                ' A blank footer slot is seeded with 0 so the addition works with a number. The
                ' new sum is formatted and stored back, so each slot keeps a running column total
                ' as text. With amounts shown, the slots are 1 to 10. Without amounts, Q1 to Q4
                ' quantities use slots 1 to 4 and Total Qty uses slot 5. Slot 0 is never touched.
                If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                Throw_Total_Footer(i) = DenFormat.ToIndianFormat(Throw_Total_Footer(i) + Q1Qty, 2)
                i = i + 1

                If ReportFilters(3) = "Y" Then
                    GridString(i) = DenFormat.ToIndianFormat(Q1Amt, 2)
                    If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                    Throw_Total_Footer(i) = DenFormat.ToIndianFormat(Throw_Total_Footer(i) + Q1Amt, 2)
                    i = i + 1
                End If

                GridString(i) = DenFormat.ToIndianFormat(Q2Qty, 2)
                If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                Throw_Total_Footer(i) = DenFormat.ToIndianFormat(Throw_Total_Footer(i) + Q2Qty, 2)
                i = i + 1

                If ReportFilters(3) = "Y" Then
                    GridString(i) = DenFormat.ToIndianFormat(Q2Amt, 2)
                    If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                    Throw_Total_Footer(i) = DenFormat.ToIndianFormat(Throw_Total_Footer(i) + Q2Amt, 2)
                    i = i + 1
                End If

                GridString(i) = DenFormat.ToIndianFormat(Q3Qty, 2)
                If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                Throw_Total_Footer(i) = DenFormat.ToIndianFormat(Throw_Total_Footer(i) + Q3Qty, 2)
                i = i + 1

                If ReportFilters(3) = "Y" Then
                    GridString(i) = DenFormat.ToIndianFormat(Q3Amt, 2)
                    If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                    Throw_Total_Footer(i) = DenFormat.ToIndianFormat(Throw_Total_Footer(i) + Q3Amt, 2)
                    i = i + 1
                End If

                GridString(i) = DenFormat.ToIndianFormat(Q4Qty, 2)
                If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                Throw_Total_Footer(i) = DenFormat.ToIndianFormat(Throw_Total_Footer(i) + Q4Qty, 2)
                i = i + 1

                If ReportFilters(3) = "Y" Then
                    GridString(i) = DenFormat.ToIndianFormat(Q4Amt, 2)
                    If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                    Throw_Total_Footer(i) = DenFormat.ToIndianFormat(Throw_Total_Footer(i) + Q4Amt, 2)
                    i = i + 1
                End If

                ' TotalQty and TotalAmt were built alongside the quarter sums, so they equal Q1
                ' plus Q2 plus Q3 plus Q4 for this group.
                GridString(i) = DenFormat.ToIndianFormat(TotalQty, 2)
                If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                Throw_Total_Footer(i) = DenFormat.ToIndianFormat(Throw_Total_Footer(i) + TotalQty, 2)
                i = i + 1

                If ReportFilters(3) = "Y" Then
                    GridString(i) = DenFormat.ToIndianFormat(TotalAmt, 2)
                    If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                    Throw_Total_Footer(i) = DenFormat.ToIndianFormat(Throw_Total_Footer(i) + TotalAmt, 2)
                    i = i + 1
                End If

                ' Called with the group's code and the row cells before the row itself is added to
                ' the list.
                Call den21net.loadMasterDataInList(MastList, GridString, 0, 1, 1, 1, MRs.Fields("code").Value)

                ListItem = New ListViewItem(GridString)
                ' The Tag holds a semicolon-separated key: a report identifier, the six filter
                ' values in order, and the group name, with a trailing semicolon.
                ListItem.Tag = "PurchaseItemGroupWiseStandardQuarterly2" & ";" & ReportFilters(0) & ";" & ReportFilters(1) & ";" & ReportFilters(2) & ";" & ReportFilters(3) & ";" & ReportFilters(4) & ";" & ReportFilters(5) & ";" & MRs.Fields("name").Value & ";"

                MastList.Items.Add(ListItem)
            End If
            MRs.MoveNext()
        End While
        ' Reached after the last group, or right away when the group query returns no rows, which
        ' leaves the list with headers only.
        MRs.Close()

        MastList.EndUpdate()
        ' Same flag settings as the early-exit path. DoEvents lets the form repaint after the
        ' hidden progress bar and the finished list.
        den21net.Den1Ledger.tmpentercnt = True
        den21net.Den1Ledger.reportAbort = True
        PrgressBar.Visible = False
        System.Windows.Forms.Application.DoEvents()
        Exit Sub


    End Sub


End Class
