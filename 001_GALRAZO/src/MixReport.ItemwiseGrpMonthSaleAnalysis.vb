' Builds a monthly sales grid per item group in a ListView. There is one candidate row per master1
' record of mastertype 5, with twelve month columns starting at the month of Comp_BooksFrom,
' followed by a total. For each group a second query sums tran2 quantity (v145) and amount (v3) by
' calendar month. Each returned month number is matched against a month table computed up front,
' which decides the column a sum lands in. ReportFilters drives both layout and query: entries 0
' and 1 add a mastercode2 restriction, entry 2 decides whether empty groups appear, and entry 3
' adds an amount column beside every quantity column. Every shown cell is also added into the
' same-numbered slot of Throw_Total_Footer, while reportAbort, tmpentercnt and the ByRef
' ReportReload coordinate cancellation and reloading with the caller.
Imports ADODB
Partial Public Class MixReport

    ''' <summary>
    ''' Results leave this method only through the controls it fills and the ByRef arrays and flags.
    ''' ReportFilters must hold at least four entries: indices 0 and 3 are read on every build, and
    ''' index 2 is read once per group. Throw_Total_Footer must reach index 26 when amounts are
    ''' shown, or index 13 otherwise, because each grid cell and its footer total share one index.
    ''' LableHading, PrgressBar, Lbl_Header2 and Lbl_Header3 are written directly. The other header
    ''' and footer labels are only handed on to AutoFitCol.
    ''' </summary>
    Public Sub ItemwiseGrpMonthSaleAnalysis(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' Short path: if the refresh box is ticked and ReportReload is already True, nothing is
        ' queried and the list keeps its current rows and columns. A first call with the box
        ' ticked still builds, because the build branch below is what sets ReportReload to True.
        If RefreshReport.Checked And ReportReload Then
            ' Puts the shared flags into the same end state the build path leaves, and DoEvents
            ' lets the hidden progress bar repaint. The closing block after End If repeats these
            ' same four steps, so on this path they run twice with no further change.
            tmpentercnt = True : reportAbort = True : PrgressBar.Visible = False : Application.DoEvents()
        Else
            ' Set before any work, so the caller's variable already reports a loaded grid. The
            ' next call with the refresh box ticked then takes the short path above, even if this
            ' build is stopped early by reportAbort.
            ReportReload = True
            Dim i As Integer
            Dim TCode As String
            Dim CostTotal As Double
            ' Only the title label is set at this point; the period caption is written further
            ' down, after the columns exist.
            LableHading.Text = "Item wise Sale Analysis"

            ' Both items and columns are cleared because the column set itself depends on
            ' ReportFilters(3). A build with amounts has 27 columns and one without has 14, so
            ' keeping the old columns would put the new cells under the wrong headers.
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()


            ' Called once before the columns are rebuilt and again after, each time with the same
            ' labels and the footer array. Throw_Total_Footer is passed by reference, so whatever
            ' it holds after these calls is the base that the per-cell totals further down add to.
            Call AutoFitCol(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            ' Head0 holds three-letter month captions and Head1 the matching month numbers. Both
            ' are sized 0 to 12, but only indices 0 to 11 are filled, one per month column.
            Dim Head0(12) As Object
            Dim Head1(12) As Object
            ' The first month column is taken from Comp_BooksFrom. Only its month part is used
            ' afterwards; its day and year play no further role.
            Dim tmpchkdate As Date : tmpchkdate = Comp_BooksFrom
            Dim ss() As String
            Dim Mastlist1 As ListViewItem
            ' Each step adds i months to the start date. With Comp_BooksFrom in April, index 0 is
            ' April (Head1 = 4), index 8 is December (12) and index 11 wraps to March (3). DateAdd
            ' clamps the day when the target month is shorter, so a start of 31 January still
            ' yields February for i = 1 and the month sequence has no gaps.
            For i = 0 To 11
                ' MonthName returns the full name in the current culture, and Mid keeps characters
                ' 1 to 3. The captions therefore follow the machine's language settings, and a
                ' name shorter than three characters is kept whole.
                Head0(i) = Mid(MonthName(Month(DateAdd(DateInterval.Month, i, tmpchkdate))), 1, 3)
                ' The month number is what the monthly query returns in its first column, so this
                ' array is the lookup that routes each query row to a column. The twelve values
                ' are all different, because twelve consecutive month offsets cover each calendar
                ' month exactly once.
                Head1(i) = Month(DateAdd(DateInterval.Month, i, tmpchkdate))
            Next
            ' Column layout: index 0 is the group name; each month then adds a quantity column
            ' and, only when ReportFilters(3) is "Y", an amount column right after it; the totals
            ' come last. With amounts that is 1 + 24 + 2 = 27 columns (indices 0 to 26), with
            ' month k at 2k+1 and 2k+2. Without amounts it is 1 + 12 + 1 = 14 columns, with month
            ' k at k+1. Every ss and footer index below follows this scheme, so adding or moving a
            ' column here means renumbering all of them.
            MastList.Columns.Add("Item Group Name", 180, HorizontalAlignment.Left)
            ' The month caption is put only on quantity headers; the amount header is a bare
            ' "Amt.". It reads correctly only while it sits directly to the right of its quantity
            ' column.
            MastList.Columns.Add(Head0(0) & " Qty.", 70, HorizontalAlignment.Right)
            If ReportFilters(3) = "Y" Then MastList.Columns.Add("Amt.", 70, HorizontalAlignment.Right)
            MastList.Columns.Add(Head0(1) & " Qty.", 70, HorizontalAlignment.Right)
            If ReportFilters(3) = "Y" Then MastList.Columns.Add("Amt.", 70, HorizontalAlignment.Right)
            MastList.Columns.Add(Head0(2) & " Qty.", 70, HorizontalAlignment.Right)
            If ReportFilters(3) = "Y" Then MastList.Columns.Add("Amt.", 70, HorizontalAlignment.Right)
            MastList.Columns.Add(Head0(3) & " Qty.", 70, HorizontalAlignment.Right)
            If ReportFilters(3) = "Y" Then MastList.Columns.Add("Amt.", 70, HorizontalAlignment.Right)
            MastList.Columns.Add(Head0(4) & " Qty.", 70, HorizontalAlignment.Right)
            If ReportFilters(3) = "Y" Then MastList.Columns.Add("Amt.", 70, HorizontalAlignment.Right)
            MastList.Columns.Add(Head0(5) & " Qty.", 70, HorizontalAlignment.Right)
            If ReportFilters(3) = "Y" Then MastList.Columns.Add("Amt.", 70, HorizontalAlignment.Right)
            MastList.Columns.Add(Head0(6) & " Qty.", 70, HorizontalAlignment.Right)
            If ReportFilters(3) = "Y" Then MastList.Columns.Add("Amt.", 70, HorizontalAlignment.Right)
            MastList.Columns.Add(Head0(7) & " Qty.", 70, HorizontalAlignment.Right)
            If ReportFilters(3) = "Y" Then MastList.Columns.Add("Amt.", 70, HorizontalAlignment.Right)
            MastList.Columns.Add(Head0(8) & " Qty.", 70, HorizontalAlignment.Right)
            If ReportFilters(3) = "Y" Then MastList.Columns.Add("Amt.", 70, HorizontalAlignment.Right)
            MastList.Columns.Add(Head0(9) & " Qty.", 70, HorizontalAlignment.Right)
            If ReportFilters(3) = "Y" Then MastList.Columns.Add("Amt.", 70, HorizontalAlignment.Right)
            MastList.Columns.Add(Head0(10) & " Qty.", 70, HorizontalAlignment.Right)
            If ReportFilters(3) = "Y" Then MastList.Columns.Add("Amt.", 70, HorizontalAlignment.Right)
            MastList.Columns.Add(Head0(11) & " Qty.", 70, HorizontalAlignment.Right)
            If ReportFilters(3) = "Y" Then MastList.Columns.Add("Amt.", 70, HorizontalAlignment.Right)
            ' Total Qty sits at index 25 with amounts or index 13 without; Total Amt, added only
            ' with amounts, sits at 26. CrQty0 and CrAmt0 fill these slots.
            MastList.Columns.Add("Total Qty", 70, HorizontalAlignment.Right)
            If ReportFilters(3) = "Y" Then MastList.Columns.Add("Total Amt", 70, HorizontalAlignment.Right)
            ' Columns and subitems appear only in Details view. Grid lines and full-row selection
            ' affect presentation alone.
            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True
            ' Runs after every column has been added, so it receives the complete layout for the
            ' mode chosen by ReportFilters(3). The report name passed here reappears after the
            ' onclick prefix in each row's Tag.
            Call SetListLvwColumnOrder("ItemwiseGrpMonthSaleAnalysis", MastList)

            ' One shared buffer of 101 strings is reused for every row. Only indices 0 to 26 are
            ' ever written, but the ListViewItem built from it receives the whole array.
            ReDim ss(100)
            Call AutoFitCol(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            ' The heading tests for "Y", while the query below adds its restriction for any value
            ' other than "N". With a value that is neither, the rows are restricted but no heading
            ' names the restriction.
            If ReportFilters(0) = "Y" Then Lbl_Header2.Text = "MC Name : " & ReportFilters(1)
            ' Fixed period caption; the actual months appear in the column headers built above.
            Lbl_Header3.Text = "Monthly"

            ' Per-group accumulators. They are declared outside the row loop and are zeroed at the
            ' top of each pass. CrQty0 and CrAmt0 collect the year's quantity and amount for the
            ' current group.
            Dim CrQty0 As Double = 0, CrAmt0 As Double = 0
            ' BkNo35 to BkNo46 hold the quantity for month offsets 0 to 11, and BkNo47 to BkNo58
            ' hold the amount for the same offsets. Month k therefore uses BkNo(35+k) and
            ' BkNo(47+k); offset 3, for example, pairs BkNo38 with BkNo50.
            Dim BkNo35 As Double = 0, BkNo36 As Double = 0, BkNo37 As Double = 0
            Dim BkNo38 As Double = 0, BkNo39 As Double = 0, BkNo40 As Double = 0
            Dim BkNo41 As Double = 0, BkNo42 As Double = 0, BkNo43 As Double = 0
            Dim BkNo44 As Double = 0, BkNo45 As Double = 0, BkNo46 As Double = 0
            Dim BkNo47 As Double = 0, BkNo48 As Double = 0, BkNo49 As Double = 0
            Dim BkNo50 As Double = 0, BkNo51 As Double = 0, BkNo52 As Double = 0
            Dim BkNo53 As Double = 0, BkNo54 As Double = 0, BkNo55 As Double = 0
            Dim BkNo56 As Double = 0, BkNo57 As Double = 0, BkNo58 As Double = 0
            Dim BillNo47 As Long = 999999999999999999

            Dim Sql As String
            Dim Chksql As Recordset
            ' Every master1 row of mastertype 5 is a candidate row, returned in name order. Its
            ' code feeds the monthly query, and its name (aliased nme) becomes the first cell and
            ' part of the Tag.
            Sql = "select code , name as nme from master1 where mastertype=5 order by name "
            Chksql = New Recordset
            ' The group rows are read forward once with EOF and MoveNext, and RecordCount is read
            ' again on every pass to compute progress.
            Chksql = QueryExecutor.RunSqlQueryReturn(Sql, 1)
            ' ProgressCounter is shared state held outside this method. It restarts at 1 so that
            ' the first row already reports a nonzero share.
            ProgressCounter = 1
            ' One pass per item group. An empty group list skips the loop entirely: the grid keeps
            ' only its headers, and no division by RecordCount takes place.
            Do While Chksql.EOF = False
                ' Checked before any work on the row, so a True value stops the build between
                ' groups. Rows already added stay in the list, and their values stay in the footer
                ' totals. If reportAbort is already True on entry, the grid ends with columns but
                ' no rows; this method itself leaves it True when it finishes.
                If reportAbort = True Then Exit Do
                ' Share of groups handled so far. With 40 groups, the first row gives 1 / 40 * 100
                ' = 2.5, which the Integer Value property rounds to 2, and the last row gives 100.
                ' The counter is increased after use, so it always holds the number of the next
                ' row.
                PrgressBar.Value = (ProgressCounter / Chksql.RecordCount) * 100 : ProgressCounter = ProgressCounter + 1
                ' Clears cells 0 to 26 so the buffer carries nothing over from the previous group.
                ' In quantity-only mode cells 14 to 26 are never refilled and stay blank, and the
                ' indices above 26 are never touched.
                ss(0) = ""
                ss(1) = ""
                ss(2) = ""
                ss(3) = ""
                ss(4) = ""
                ss(5) = ""
                ss(6) = ""
                ss(7) = ""
                ss(8) = ""
                ss(9) = ""
                ss(10) = ""
                ss(11) = ""
                ss(12) = ""
                ss(13) = ""
                ss(14) = ""
                ss(15) = ""
                ss(16) = ""
                ss(17) = ""
                ss(18) = ""
                ss(19) = ""
                ss(20) = ""
                ss(21) = ""
                ss(22) = ""
                ss(23) = ""
                ss(24) = ""
                ss(25) = ""
                ss(26) = ""

                ' All 24 month variables and both totals go back to zero. A month absent from the
                ' query result must show 0, not the previous group's figure.
                CrQty0 = 0 : CrAmt0 = 0
                BkNo35 = 0 : BkNo36 = 0 : BkNo37 = 0 : BkNo38 = 0
                BkNo39 = 0 : BkNo40 = 0 : BkNo41 = 0 : BkNo42 = 0
                BkNo43 = 0 : BkNo44 = 0 : BkNo45 = 0 : BkNo46 = 0
                BkNo47 = 0 : BkNo48 = 0 : BkNo49 = 0 : BkNo50 = 0
                BkNo51 = 0 : BkNo52 = 0 : BkNo53 = 0 : BkNo54 = 0
                BkNo55 = 0 : BkNo56 = 0 : BkNo57 = 0 : BkNo58 = 0

                ' The group code is passed through cq, "-1" is appended, and the result is placed
                ' inside the IN (...) list of the monthly query as literal SQL text.
                TCode = cq(Chksql.Fields("code").Value) & "-1"
                Dim Sql1 As String
                Dim Chksql1 As Recordset
                ' Exactly "N" means no mastercode2 restriction. Any other value, "Y" included,
                ' adds one, using the code that MasterData.MasterName2Code returns for the name in
                ' ReportFilters(1).
                If ReportFilters(0) = "N" Then
                    Sql1 = "select month(dated),sum(v145) as netqty,sum(v3) as netamt  "
                    ' Only rows with vchtype 9 or 3 and trantype 1 are summed. No date condition
                    ' is applied, and grouping is by month number alone. Transactions from the
                    ' same calendar month of different years therefore fall into one group and one
                    ' column.
                    Sql1 = Sql1 & " from tran2   where mastercode1 in (" & TCode & ") and vchtype in (9,3) and trantype=1 "
                    Sql1 = Sql1 & " group by month (dated) "
                Else
                    Sql1 = "select month(dated),sum(v145) as netqty,sum(v3) as netamt  "
                    ' The code returned by MasterName2Code, called with the selected name and the
                    ' arguments 11 and 0, is concatenated into the SQL text as the right side of
                    ' the mastercode2 equality.
                    Sql1 = Sql1 & " from tran2   where mastercode2 = " & MasterData.MasterName2Code(ReportFilters(1), 11, 0) & " and mastercode1 in (" & TCode & ") and vchtype in (9,3) and trantype=1 "
                    Sql1 = Sql1 & " group by month (dated) "
                End If
                Chksql1 = New Recordset
                ' The result has at most twelve rows, one per month number present. The month
                ' column has no alias, so the loop below reads it by position as Fields(0), while
                ' the sums are read by their aliases.
                Chksql1 = QueryExecutor.RunSqlQueryReturn(Sql1, 1)

                ' Each result row is compared with all twelve entries of Head1 and matches exactly
                ' one, because those entries cover every month once. Example with Comp_BooksFrom
                ' in April: a row for month 6 matches Head1(2), so its sums go into BkNo37 and
                ' BkNo49 and are also added to CrQty0 and CrAmt0.
                Do While Chksql1.EOF = False
                    ' Each month appears only once in the grouped result. Assigning to BkNo35 and
                    ' adding to CrQty0 therefore record the same figure for this month. The order
                    ' of the statements inside each block varies from block to block but has no
                    ' effect.
                    If Chksql1.Fields(0).Value = Head1(0) Then
                        CrQty0 = CrQty0 + Chksql1.Fields("netqty").Value
                        CrAmt0 = CrAmt0 + Chksql1.Fields("netamt").Value
                        BkNo35 = Chksql1.Fields("netqty").Value
                        BkNo47 = Chksql1.Fields("netamt").Value
                    End If
                    If Chksql1.Fields(0).Value = Head1(1) Then
                        BkNo36 = Chksql1.Fields("netqty").Value
                        BkNo48 = Chksql1.Fields("netamt").Value
                        CrQty0 = CrQty0 + Chksql1.Fields("netqty").Value
                        CrAmt0 = CrAmt0 + Chksql1.Fields("netamt").Value
                    End If
                    If Chksql1.Fields(0).Value = Head1(2) Then
                        BkNo37 = Chksql1.Fields("netqty").Value
                        BkNo49 = Chksql1.Fields("netamt").Value
                        CrQty0 = CrQty0 + Chksql1.Fields("netqty").Value
                        CrAmt0 = CrAmt0 + Chksql1.Fields("netamt").Value
                    End If
                    If Chksql1.Fields(0).Value = Head1(3) Then
                        BkNo38 = Chksql1.Fields("netqty").Value
                        BkNo50 = Chksql1.Fields("netamt").Value
                        CrQty0 = CrQty0 + Chksql1.Fields("netqty").Value
                        CrAmt0 = CrAmt0 + Chksql1.Fields("netamt").Value
                    End If
                    If Chksql1.Fields(0).Value = Head1(4) Then
                        BkNo39 = Chksql1.Fields("netqty").Value
                        BkNo51 = Chksql1.Fields("netamt").Value
                        CrQty0 = CrQty0 + Chksql1.Fields("netqty").Value
                        CrAmt0 = CrAmt0 + Chksql1.Fields("netamt").Value
                    End If
                    If Chksql1.Fields(0).Value = Head1(5) Then
                        BkNo40 = Chksql1.Fields("netqty").Value
                        BkNo52 = Chksql1.Fields("netamt").Value
                        CrQty0 = CrQty0 + Chksql1.Fields("netqty").Value
                        CrAmt0 = CrAmt0 + Chksql1.Fields("netamt").Value
                    End If
                    If Chksql1.Fields(0).Value = Head1(6) Then
                        BkNo41 = Chksql1.Fields("netqty").Value
                        BkNo53 = Chksql1.Fields("netamt").Value
                        CrQty0 = CrQty0 + Chksql1.Fields("netqty").Value
                        CrAmt0 = CrAmt0 + Chksql1.Fields("netamt").Value
                    End If
                    If Chksql1.Fields(0).Value = Head1(7) Then
                        BkNo42 = Chksql1.Fields("netqty").Value
                        BkNo54 = Chksql1.Fields("netamt").Value
                        CrQty0 = CrQty0 + Chksql1.Fields("netqty").Value
                        CrAmt0 = CrAmt0 + Chksql1.Fields("netamt").Value
                    End If
                    If Chksql1.Fields(0).Value = Head1(8) Then
                        BkNo43 = Chksql1.Fields("netqty").Value
                        BkNo55 = Chksql1.Fields("netamt").Value
                        CrQty0 = CrQty0 + Chksql1.Fields("netqty").Value
                        CrAmt0 = CrAmt0 + Chksql1.Fields("netamt").Value
                    End If
                    If Chksql1.Fields(0).Value = Head1(9) Then
                        BkNo44 = Chksql1.Fields("netqty").Value
                        BkNo56 = Chksql1.Fields("netamt").Value
                        CrQty0 = CrQty0 + Chksql1.Fields("netqty").Value
                        CrAmt0 = CrAmt0 + Chksql1.Fields("netamt").Value
                    End If
                    If Chksql1.Fields(0).Value = Head1(10) Then
                        BkNo45 = Chksql1.Fields("netqty").Value
                        BkNo57 = Chksql1.Fields("netamt").Value
                        CrQty0 = CrQty0 + Chksql1.Fields("netqty").Value
                        CrAmt0 = CrAmt0 + Chksql1.Fields("netamt").Value
                    End If
                    ' Offset 11 is the month just before the start month, e.g. March for an April
                    ' start; its sums go to BkNo46 and BkNo58.
                    If Chksql1.Fields(0).Value = Head1(11) Then
                        BkNo46 = Chksql1.Fields("netqty").Value
                        BkNo58 = Chksql1.Fields("netamt").Value
                        CrQty0 = CrQty0 + Chksql1.Fields("netqty").Value
                        CrAmt0 = CrAmt0 + Chksql1.Fields("netamt").Value
                    End If
                    ' Advancing here is what ends the inner loop; without it the same month row
                    ' would be matched forever.
                    Chksql1.MoveNext()
                Loop

                ' With ReportFilters(2) = "Y" every group is listed, even one with no matching
                ' transactions, whose cells then all show zero. Otherwise the Else branch shows
                ' only groups with a nonzero total. Both branches fill cells and footers by the
                ' same rules.
                If ReportFilters(2) = "Y" Then
                    ss(0) = Chksql.Fields("nme").Value
                    ' With amounts, a month's quantity and amount are sign-corrected together: if
                    ' either one is negative, both are multiplied by -1.
                    If ReportFilters(3) = "Y" Then
                        ' Examples: quantity -10 with amount -500 shows as 10 and 500. Quantity -3
                        ' with amount 150 shows as 3 and -150, and that -150 is also what enters
                        ' the footer. Only pairs with no negative member pass through unchanged.
                        If BkNo35 < 0 Or BkNo47 < 0 Then
                            ss(1) = myFormat(BkNo35 * -1, 2)
                            ' A footer slot that is Nothing, empty or only blanks is seeded with 0
                            ' before parsing, because CDbl on an empty string throws. Nothing here
                            ' resets a slot, so it keeps adding across every row of this build.
                            If Len(Trim(Throw_Total_Footer(1))) = 0 Then Throw_Total_Footer(1) = 0
                            ' The running total is kept as text: the slot is parsed with CDbl, the
                            ' cell's value is added, and the sum is formatted again by myFormat
                            ' with 2. Whatever text myFormat produces must therefore stay readable
                            ' by CDbl when the next row adds to it.
                            Throw_Total_Footer(1) = myFormat(CDbl(Throw_Total_Footer(1)) + CDbl(BkNo35 * -1), 2)
                            ss(2) = myFormat(BkNo47 * -1, 2)
                            If Len(Trim(Throw_Total_Footer(2))) = 0 Then Throw_Total_Footer(2) = 0
                            Throw_Total_Footer(2) = myFormat(CDbl(Throw_Total_Footer(2)) + CDbl(BkNo47 * -1), 2)
                        Else
                            ss(1) = myFormat(BkNo35, 2)
                            If Len(Trim(Throw_Total_Footer(1))) = 0 Then Throw_Total_Footer(1) = 0
                            Throw_Total_Footer(1) = myFormat(CDbl(Throw_Total_Footer(1)) + CDbl(BkNo35), 2)
                            ss(2) = myFormat(BkNo47, 2)
                            If Len(Trim(Throw_Total_Footer(2))) = 0 Then Throw_Total_Footer(2) = 0
                            Throw_Total_Footer(2) = myFormat(CDbl(Throw_Total_Footer(2)) + CDbl(BkNo47), 2)
                        End If
                    Else
                        ' Without amounts, a negative quantity is simply flipped, so the cell and
                        ' its footer show its magnitude: -7 shows as 7.
                        If BkNo35 < 0 Then
                            ss(1) = myFormat(BkNo35 * -1, 2)
                            If Len(Trim(Throw_Total_Footer(1))) = 0 Then Throw_Total_Footer(1) = 0
                            Throw_Total_Footer(1) = myFormat(CDbl(Throw_Total_Footer(1)) + CDbl(BkNo35 * -1), 2)
                        Else
                            ss(1) = myFormat(BkNo35, 2)
                            If Len(Trim(Throw_Total_Footer(1))) = 0 Then Throw_Total_Footer(1) = 0
                            Throw_Total_Footer(1) = myFormat(CDbl(Throw_Total_Footer(1)) + CDbl(BkNo35), 2)
                        End If
                    End If

                    ' Month offset 1 (Head1(1), e.g. May for an April start): quantity BkNo36 and
                    ' amount BkNo48 fill cells 3 and 4 with amounts; in quantity-only mode BkNo36
                    ' alone fills cell 2.
                    If ReportFilters(3) = "Y" Then
                        If BkNo36 < 0 Or BkNo48 < 0 Then
                            ss(3) = myFormat(BkNo36 * -1, 2)
                            If Len(Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0
                            Throw_Total_Footer(3) = myFormat(CDbl(Throw_Total_Footer(3)) + CDbl(BkNo36 * -1), 2)
                            ss(4) = myFormat(BkNo48 * -1, 2)
                            If Len(Trim(Throw_Total_Footer(4))) = 0 Then Throw_Total_Footer(4) = 0
                            Throw_Total_Footer(4) = myFormat(CDbl(Throw_Total_Footer(4)) + CDbl(BkNo48 * -1), 2)
                        Else
                            ss(3) = myFormat(BkNo36, 2)
                            If Len(Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0
                            Throw_Total_Footer(3) = myFormat(CDbl(Throw_Total_Footer(3)) + CDbl(BkNo36), 2)
                            ss(4) = myFormat(BkNo48, 2)
                            If Len(Trim(Throw_Total_Footer(4))) = 0 Then Throw_Total_Footer(4) = 0
                            Throw_Total_Footer(4) = myFormat(CDbl(Throw_Total_Footer(4)) + CDbl(BkNo48), 2)
                        End If
                    Else
                        ' Cell and footer 2 mean different things in the two modes: the first
                        ' month's amount with amounts, the second month's quantity without. Each
                        ' build uses only one mode, so a footer slot always matches the header
                        ' currently above it.
                        If BkNo36 < 0 Then
                            ss(2) = myFormat(BkNo36 * -1, 2)
                            If Len(Trim(Throw_Total_Footer(2))) = 0 Then Throw_Total_Footer(2) = 0
                            Throw_Total_Footer(2) = myFormat(CDbl(Throw_Total_Footer(2)) + CDbl(BkNo36 * -1), 2)
                        Else
                            ss(2) = myFormat(BkNo36, 2)
                            If Len(Trim(Throw_Total_Footer(2))) = 0 Then Throw_Total_Footer(2) = 0
                            Throw_Total_Footer(2) = myFormat(CDbl(Throw_Total_Footer(2)) + CDbl(BkNo36), 2)
                        End If
                    End If

                    ' Month offset 2 (June for an April start): quantity BkNo37 and amount BkNo49
                    ' go to cells 5 and 6 with amounts, or the quantity alone goes to cell 3.
                    If ReportFilters(3) = "Y" Then
                        If BkNo37 < 0 Or BkNo49 < 0 Then
                            ss(5) = myFormat(BkNo37 * -1, 2)
                            If Len(Trim(Throw_Total_Footer(5))) = 0 Then Throw_Total_Footer(5) = 0
                            Throw_Total_Footer(5) = myFormat(CDbl(Throw_Total_Footer(5)) + CDbl(BkNo37 * -1), 2)
                            ss(6) = myFormat(BkNo49 * -1, 2)
                            If Len(Trim(Throw_Total_Footer(6))) = 0 Then Throw_Total_Footer(6) = 0
                            Throw_Total_Footer(6) = myFormat(CDbl(Throw_Total_Footer(6)) + CDbl(BkNo49 * -1), 2)
                        Else
                            ss(5) = myFormat(BkNo37, 2)
                            If Len(Trim(Throw_Total_Footer(5))) = 0 Then Throw_Total_Footer(5) = 0
                            Throw_Total_Footer(5) = myFormat(CDbl(Throw_Total_Footer(5)) + CDbl(BkNo37), 2)
                            ss(6) = myFormat(BkNo49, 2)
                            If Len(Trim(Throw_Total_Footer(6))) = 0 Then Throw_Total_Footer(6) = 0
                            Throw_Total_Footer(6) = myFormat(CDbl(Throw_Total_Footer(6)) + CDbl(BkNo49), 2)
                        End If
                    Else
                        If BkNo37 < 0 Then
                            ss(3) = myFormat(BkNo37 * -1, 2)
                            If Len(Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0
                            Throw_Total_Footer(3) = myFormat(CDbl(Throw_Total_Footer(3)) + CDbl(BkNo37 * -1), 2)
                        Else
                            ss(3) = myFormat(BkNo37, 2)
                            If Len(Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0
                            Throw_Total_Footer(3) = myFormat(CDbl(Throw_Total_Footer(3)) + CDbl(BkNo37), 2)
                        End If
                    End If

                    ' Offset 3 (July for an April start) uses BkNo38 and BkNo50: cells 7 and 8
                    ' with amounts, cell 4 in quantity-only mode.
                    If ReportFilters(3) = "Y" Then
                        If BkNo38 < 0 Or BkNo50 < 0 Then
                            ss(7) = myFormat(BkNo38 * -1, 2)
                            If Len(Trim(Throw_Total_Footer(7))) = 0 Then Throw_Total_Footer(7) = 0
                            Throw_Total_Footer(7) = myFormat(CDbl(Throw_Total_Footer(7)) + CDbl(BkNo38 * -1), 2)
                            ss(8) = myFormat(BkNo50 * -1, 2)
                            If Len(Trim(Throw_Total_Footer(8))) = 0 Then Throw_Total_Footer(8) = 0
                            Throw_Total_Footer(8) = myFormat(CDbl(Throw_Total_Footer(8)) + CDbl(BkNo50 * -1), 2)
                        Else
                            ss(7) = myFormat(BkNo38, 2)
                            If Len(Trim(Throw_Total_Footer(7))) = 0 Then Throw_Total_Footer(7) = 0
                            Throw_Total_Footer(7) = myFormat(CDbl(Throw_Total_Footer(7)) + CDbl(BkNo38), 2)
                            ss(8) = myFormat(BkNo50, 2)
                            If Len(Trim(Throw_Total_Footer(8))) = 0 Then Throw_Total_Footer(8) = 0
                            Throw_Total_Footer(8) = myFormat(CDbl(Throw_Total_Footer(8)) + CDbl(BkNo50), 2)
                        End If
                    Else
                        If BkNo38 < 0 Then
                            ss(4) = myFormat(BkNo38 * -1, 2)
                            If Len(Trim(Throw_Total_Footer(4))) = 0 Then Throw_Total_Footer(4) = 0
                            Throw_Total_Footer(4) = myFormat(CDbl(Throw_Total_Footer(4)) + CDbl(BkNo38 * -1), 2)
                        Else
                            ss(4) = myFormat(BkNo38, 2)
                            If Len(Trim(Throw_Total_Footer(4))) = 0 Then Throw_Total_Footer(4) = 0
                            Throw_Total_Footer(4) = myFormat(CDbl(Throw_Total_Footer(4)) + CDbl(BkNo38), 2)
                        End If
                    End If

                    ' Offset 4 (August for an April start): BkNo39 and BkNo51 fill cells 9 and 10,
                    ' or BkNo39 alone fills cell 5 without amounts.
                    If ReportFilters(3) = "Y" Then
                        If BkNo39 < 0 Or BkNo51 < 0 Then
                            ss(9) = myFormat(BkNo39 * -1, 2)
                            If Len(Trim(Throw_Total_Footer(9))) = 0 Then Throw_Total_Footer(9) = 0
                            Throw_Total_Footer(9) = myFormat(CDbl(Throw_Total_Footer(9)) + CDbl(BkNo39 * -1), 2)
                            ss(10) = myFormat(BkNo51 * -1, 2)
                            If Len(Trim(Throw_Total_Footer(10))) = 0 Then Throw_Total_Footer(10) = 0
                            Throw_Total_Footer(10) = myFormat(CDbl(Throw_Total_Footer(10)) + CDbl(BkNo51 * -1), 2)
                        Else
                            ss(9) = myFormat(BkNo39, 2)
                            If Len(Trim(Throw_Total_Footer(9))) = 0 Then Throw_Total_Footer(9) = 0
                            Throw_Total_Footer(9) = myFormat(CDbl(Throw_Total_Footer(9)) + CDbl(BkNo39), 2)
                            ss(10) = myFormat(BkNo51, 2)
                            If Len(Trim(Throw_Total_Footer(10))) = 0 Then Throw_Total_Footer(10) = 0
                            Throw_Total_Footer(10) = myFormat(CDbl(Throw_Total_Footer(10)) + CDbl(BkNo51), 2)
                        End If
                    Else
                        If BkNo39 < 0 Then
                            ss(5) = myFormat(BkNo39 * -1, 2)
                            If Len(Trim(Throw_Total_Footer(5))) = 0 Then Throw_Total_Footer(5) = 0
                            Throw_Total_Footer(5) = myFormat(CDbl(Throw_Total_Footer(5)) + CDbl(BkNo39 * -1), 2)
                        Else
                            ss(5) = myFormat(BkNo39, 2)
                            If Len(Trim(Throw_Total_Footer(5))) = 0 Then Throw_Total_Footer(5) = 0
                            Throw_Total_Footer(5) = myFormat(CDbl(Throw_Total_Footer(5)) + CDbl(BkNo39), 2)
                        End If
                    End If

                    ' Offset 5 (September for an April start): BkNo40 and BkNo52 go into cells 11
                    ' and 12, or BkNo40 into cell 6.
                    If ReportFilters(3) = "Y" Then
                        If BkNo40 < 0 Or BkNo52 < 0 Then
                            ss(11) = myFormat(BkNo40 * -1, 2)
                            If Len(Trim(Throw_Total_Footer(11))) = 0 Then Throw_Total_Footer(11) = 0
                            Throw_Total_Footer(11) = myFormat(CDbl(Throw_Total_Footer(11)) + CDbl(BkNo40 * -1), 2)
                            ss(12) = myFormat(BkNo52 * -1, 2)
                            If Len(Trim(Throw_Total_Footer(12))) = 0 Then Throw_Total_Footer(12) = 0
                            Throw_Total_Footer(12) = myFormat(CDbl(Throw_Total_Footer(12)) + CDbl(BkNo52 * -1), 2)
                        Else
                            ss(11) = myFormat(BkNo40, 2)
                            If Len(Trim(Throw_Total_Footer(11))) = 0 Then Throw_Total_Footer(11) = 0
                            Throw_Total_Footer(11) = myFormat(CDbl(Throw_Total_Footer(11)) + CDbl(BkNo40), 2)
                            ss(12) = myFormat(BkNo52, 2)
                            If Len(Trim(Throw_Total_Footer(12))) = 0 Then Throw_Total_Footer(12) = 0
                            Throw_Total_Footer(12) = myFormat(CDbl(Throw_Total_Footer(12)) + CDbl(BkNo52), 2)
                        End If
                    Else
                        If BkNo40 < 0 Then
                            ss(6) = myFormat(BkNo40 * -1, 2)
                            If Len(Trim(Throw_Total_Footer(6))) = 0 Then Throw_Total_Footer(6) = 0
                            Throw_Total_Footer(6) = myFormat(CDbl(Throw_Total_Footer(6)) + CDbl(BkNo40 * -1), 2)
                        Else
                            ss(6) = myFormat(BkNo40, 2)
                            If Len(Trim(Throw_Total_Footer(6))) = 0 Then Throw_Total_Footer(6) = 0
                            Throw_Total_Footer(6) = myFormat(CDbl(Throw_Total_Footer(6)) + CDbl(BkNo40), 2)
                        End If
                    End If

                    ' Offset 6 (October for an April start): BkNo41 and BkNo53 go into cells 13
                    ' and 14. In quantity-only mode cell 13 is the Total Qty slot, so this month
                    ' goes to cell 7 instead and cell 13 is left for CrQty0.
                    If ReportFilters(3) = "Y" Then
                        If BkNo41 < 0 Or BkNo53 < 0 Then
                            ss(13) = myFormat(BkNo41 * -1, 2)
                            If Len(Trim(Throw_Total_Footer(13))) = 0 Then Throw_Total_Footer(13) = 0
                            Throw_Total_Footer(13) = myFormat(CDbl(Throw_Total_Footer(13)) + CDbl(BkNo41 * -1), 2)
                            ss(14) = myFormat(BkNo53 * -1, 2)
                            If Len(Trim(Throw_Total_Footer(14))) = 0 Then Throw_Total_Footer(14) = 0
                            Throw_Total_Footer(14) = myFormat(CDbl(Throw_Total_Footer(14)) + CDbl(BkNo53 * -1), 2)
                        Else
                            ss(13) = myFormat(BkNo41, 2)
                            If Len(Trim(Throw_Total_Footer(13))) = 0 Then Throw_Total_Footer(13) = 0
                            Throw_Total_Footer(13) = myFormat(CDbl(Throw_Total_Footer(13)) + CDbl(BkNo41), 2)
                            ss(14) = myFormat(BkNo53, 2)
                            If Len(Trim(Throw_Total_Footer(14))) = 0 Then Throw_Total_Footer(14) = 0
                            Throw_Total_Footer(14) = myFormat(CDbl(Throw_Total_Footer(14)) + CDbl(BkNo53), 2)
                        End If
                    Else
                        If BkNo41 < 0 Then
                            ss(7) = myFormat(BkNo41 * -1, 2)
                            If Len(Trim(Throw_Total_Footer(7))) = 0 Then Throw_Total_Footer(7) = 0
                            Throw_Total_Footer(7) = myFormat(CDbl(Throw_Total_Footer(7)) + CDbl(BkNo41 * -1), 2)
                        Else
                            ss(7) = myFormat(BkNo41, 2)
                            If Len(Trim(Throw_Total_Footer(7))) = 0 Then Throw_Total_Footer(7) = 0
                            Throw_Total_Footer(7) = myFormat(CDbl(Throw_Total_Footer(7)) + CDbl(BkNo41), 2)
                        End If
                    End If

                    ' Offset 7 (November for an April start): BkNo42 and BkNo54 go into cells 15
                    ' and 16, or into cell 8 without amounts.
                    If ReportFilters(3) = "Y" Then
                        If BkNo42 < 0 Or BkNo54 < 0 Then
                            ss(15) = myFormat(BkNo42 * -1, 2)
                            If Len(Trim(Throw_Total_Footer(15))) = 0 Then Throw_Total_Footer(15) = 0
                            Throw_Total_Footer(15) = myFormat(CDbl(Throw_Total_Footer(15)) + CDbl(BkNo42 * -1), 2)
                            ss(16) = myFormat(BkNo54 * -1, 2)
                            If Len(Trim(Throw_Total_Footer(16))) = 0 Then Throw_Total_Footer(16) = 0
                            Throw_Total_Footer(16) = myFormat(CDbl(Throw_Total_Footer(16)) + CDbl(BkNo54 * -1), 2)
                        Else
                            ss(15) = myFormat(BkNo42, 2)
                            If Len(Trim(Throw_Total_Footer(15))) = 0 Then Throw_Total_Footer(15) = 0
                            Throw_Total_Footer(15) = myFormat(CDbl(Throw_Total_Footer(15)) + CDbl(BkNo42), 2)
                            ss(16) = myFormat(BkNo54, 2)
                            If Len(Trim(Throw_Total_Footer(16))) = 0 Then Throw_Total_Footer(16) = 0
                            Throw_Total_Footer(16) = myFormat(CDbl(Throw_Total_Footer(16)) + CDbl(BkNo54), 2)
                        End If
                    Else
                        If BkNo42 < 0 Then
                            ss(8) = myFormat(BkNo42 * -1, 2)
                            If Len(Trim(Throw_Total_Footer(8))) = 0 Then Throw_Total_Footer(8) = 0
                            Throw_Total_Footer(8) = myFormat(CDbl(Throw_Total_Footer(8)) + CDbl(BkNo42 * -1), 2)
                        Else
                            ss(8) = myFormat(BkNo42, 2)
                            If Len(Trim(Throw_Total_Footer(8))) = 0 Then Throw_Total_Footer(8) = 0
                            Throw_Total_Footer(8) = myFormat(CDbl(Throw_Total_Footer(8)) + CDbl(BkNo42), 2)
                        End If
                    End If

                    ' Offset 8 (December for an April start): BkNo43 and BkNo55 go into cells 17
                    ' and 18, or into cell 9.
                    If ReportFilters(3) = "Y" Then
                        If BkNo43 < 0 Or BkNo55 < 0 Then
                            ss(17) = myFormat(BkNo43 * -1, 2)
                            If Len(Trim(Throw_Total_Footer(17))) = 0 Then Throw_Total_Footer(17) = 0
                            Throw_Total_Footer(17) = myFormat(CDbl(Throw_Total_Footer(17)) + CDbl(BkNo43 * -1), 2)
                            ss(18) = myFormat(BkNo55 * -1, 2)
                            If Len(Trim(Throw_Total_Footer(18))) = 0 Then Throw_Total_Footer(18) = 0
                            Throw_Total_Footer(18) = myFormat(CDbl(Throw_Total_Footer(18)) + CDbl(BkNo55 * -1), 2)
                        Else
                            ss(17) = myFormat(BkNo43, 2)
                            If Len(Trim(Throw_Total_Footer(17))) = 0 Then Throw_Total_Footer(17) = 0
                            Throw_Total_Footer(17) = myFormat(CDbl(Throw_Total_Footer(17)) + CDbl(BkNo43), 2)
                            ss(18) = myFormat(BkNo55, 2)
                            If Len(Trim(Throw_Total_Footer(18))) = 0 Then Throw_Total_Footer(18) = 0
                            Throw_Total_Footer(18) = myFormat(CDbl(Throw_Total_Footer(18)) + CDbl(BkNo55), 2)
                        End If
                    Else
                        If BkNo43 < 0 Then
                            ss(9) = myFormat(BkNo43 * -1, 2)
                            If Len(Trim(Throw_Total_Footer(9))) = 0 Then Throw_Total_Footer(9) = 0
                            Throw_Total_Footer(9) = myFormat(CDbl(Throw_Total_Footer(9)) + CDbl(BkNo43 * -1), 2)
                        Else
                            ss(9) = myFormat(BkNo43, 2)
                            If Len(Trim(Throw_Total_Footer(9))) = 0 Then Throw_Total_Footer(9) = 0
                            Throw_Total_Footer(9) = myFormat(CDbl(Throw_Total_Footer(9)) + CDbl(BkNo43), 2)
                        End If
                    End If

                    ' Offset 9 (January for an April start, though the query takes no account of
                    ' years): BkNo44 and BkNo56 go into cells 19 and 20, or into cell 10.
                    If ReportFilters(3) = "Y" Then
                        If BkNo44 < 0 Or BkNo56 < 0 Then
                            ss(19) = myFormat(BkNo44 * -1, 2)
                            If Len(Trim(Throw_Total_Footer(19))) = 0 Then Throw_Total_Footer(19) = 0
                            Throw_Total_Footer(19) = myFormat(CDbl(Throw_Total_Footer(19)) + CDbl(BkNo44 * -1), 2)
                            ss(20) = myFormat(BkNo56 * -1, 2)
                            If Len(Trim(Throw_Total_Footer(20))) = 0 Then Throw_Total_Footer(20) = 0
                            Throw_Total_Footer(20) = myFormat(CDbl(Throw_Total_Footer(20)) + CDbl(BkNo56 * -1), 2)
                        Else
                            ss(19) = myFormat(BkNo44, 2)
                            If Len(Trim(Throw_Total_Footer(19))) = 0 Then Throw_Total_Footer(19) = 0
                            Throw_Total_Footer(19) = myFormat(CDbl(Throw_Total_Footer(19)) + CDbl(BkNo44), 2)
                            ss(20) = myFormat(BkNo56, 2)
                            If Len(Trim(Throw_Total_Footer(20))) = 0 Then Throw_Total_Footer(20) = 0
                            Throw_Total_Footer(20) = myFormat(CDbl(Throw_Total_Footer(20)) + CDbl(BkNo56), 2)
                        End If
                    Else
                        If BkNo44 < 0 Then
                            ss(10) = myFormat(BkNo44 * -1, 2)
                            If Len(Trim(Throw_Total_Footer(10))) = 0 Then Throw_Total_Footer(10) = 0
                            Throw_Total_Footer(10) = myFormat(CDbl(Throw_Total_Footer(10)) + CDbl(BkNo44 * -1), 2)
                        Else
                            ss(10) = myFormat(BkNo44, 2)
                            If Len(Trim(Throw_Total_Footer(10))) = 0 Then Throw_Total_Footer(10) = 0
                            Throw_Total_Footer(10) = myFormat(CDbl(Throw_Total_Footer(10)) + CDbl(BkNo44), 2)
                        End If
                    End If

                    ' Offset 10 (February for an April start): BkNo45 and BkNo57 go into cells 21
                    ' and 22, or into cell 11.
                    If ReportFilters(3) = "Y" Then
                        If BkNo45 < 0 Or BkNo57 < 0 Then
                            ss(21) = myFormat(BkNo45 * -1, 2)
                            If Len(Trim(Throw_Total_Footer(21))) = 0 Then Throw_Total_Footer(21) = 0
                            Throw_Total_Footer(21) = myFormat(CDbl(Throw_Total_Footer(21)) + CDbl(BkNo45 * -1), 2)
                            ss(22) = myFormat(BkNo57 * -1, 2)
                            If Len(Trim(Throw_Total_Footer(22))) = 0 Then Throw_Total_Footer(22) = 0
                            Throw_Total_Footer(22) = myFormat(CDbl(Throw_Total_Footer(22)) + CDbl(BkNo57 * -1), 2)
                        Else
                            ss(21) = myFormat(BkNo45, 2)
                            If Len(Trim(Throw_Total_Footer(21))) = 0 Then Throw_Total_Footer(21) = 0
                            Throw_Total_Footer(21) = myFormat(CDbl(Throw_Total_Footer(21)) + CDbl(BkNo45), 2)
                            ss(22) = myFormat(BkNo57, 2)
                            If Len(Trim(Throw_Total_Footer(22))) = 0 Then Throw_Total_Footer(22) = 0
                            Throw_Total_Footer(22) = myFormat(CDbl(Throw_Total_Footer(22)) + CDbl(BkNo57), 2)
                        End If
                    Else
                        If BkNo45 < 0 Then
                            ss(11) = myFormat(BkNo45 * -1, 2)
                            If Len(Trim(Throw_Total_Footer(11))) = 0 Then Throw_Total_Footer(11) = 0
                            Throw_Total_Footer(11) = myFormat(CDbl(Throw_Total_Footer(11)) + CDbl(BkNo45 * -1), 2)
                        Else
                            ss(11) = myFormat(BkNo45, 2)
                            If Len(Trim(Throw_Total_Footer(11))) = 0 Then Throw_Total_Footer(11) = 0
                            Throw_Total_Footer(11) = myFormat(CDbl(Throw_Total_Footer(11)) + CDbl(BkNo45), 2)
                        End If
                    End If

                    ' Offset 11, the month before the start month: BkNo46 and BkNo58 go into cells
                    ' 23 and 24, or into cell 12, the last month cell before the quantity-only
                    ' total.
                    If ReportFilters(3) = "Y" Then
                        If BkNo46 < 0 Or BkNo58 < 0 Then
                            ss(23) = myFormat(BkNo46 * -1, 2)
                            If Len(Trim(Throw_Total_Footer(23))) = 0 Then Throw_Total_Footer(23) = 0
                            Throw_Total_Footer(23) = myFormat(CDbl(Throw_Total_Footer(23)) + CDbl(BkNo46 * -1), 2)
                            ss(24) = myFormat(BkNo58 * -1, 2)
                            If Len(Trim(Throw_Total_Footer(24))) = 0 Then Throw_Total_Footer(24) = 0
                            Throw_Total_Footer(24) = myFormat(CDbl(Throw_Total_Footer(24)) + CDbl(BkNo58 * -1), 2)
                        Else
                            ss(23) = myFormat(BkNo46, 2)
                            If Len(Trim(Throw_Total_Footer(23))) = 0 Then Throw_Total_Footer(23) = 0
                            Throw_Total_Footer(23) = myFormat(CDbl(Throw_Total_Footer(23)) + CDbl(BkNo46), 2)
                            ss(24) = myFormat(BkNo58, 2)
                            If Len(Trim(Throw_Total_Footer(24))) = 0 Then Throw_Total_Footer(24) = 0
                            Throw_Total_Footer(24) = myFormat(CDbl(Throw_Total_Footer(24)) + CDbl(BkNo58), 2)
                        End If
                    Else
                        If BkNo46 < 0 Then
                            ss(12) = myFormat(BkNo46 * -1, 2)
                            If Len(Trim(Throw_Total_Footer(12))) = 0 Then Throw_Total_Footer(12) = 0
                            Throw_Total_Footer(12) = myFormat(CDbl(Throw_Total_Footer(12)) + CDbl(BkNo46 * -1), 2)
                        Else
                            ss(12) = myFormat(BkNo46, 2)
                            If Len(Trim(Throw_Total_Footer(12))) = 0 Then Throw_Total_Footer(12) = 0
                            Throw_Total_Footer(12) = myFormat(CDbl(Throw_Total_Footer(12)) + CDbl(BkNo46), 2)
                        End If
                    End If

                    ' The total pair gets its own sign test on CrQty0 and CrAmt0, independent of
                    ' the months. Example: April 10 units for 100 and May -4 units for -40 show as
                    ' 10/100 and 4/40, yet the totals are 6 and 60. Once any month is flipped, a
                    ' row's month cells need not add up to its total cell, and the same holds for
                    ' the footers.
                    If ReportFilters(3) = "Y" Then
                        If CrQty0 < 0 Or CrAmt0 < 0 Then
                            ss(25) = myFormat(CrQty0 * -1, 2)
                            If Len(Trim(Throw_Total_Footer(25))) = 0 Then Throw_Total_Footer(25) = 0
                            Throw_Total_Footer(25) = myFormat(CDbl(Throw_Total_Footer(25)) + CDbl(CrQty0 * -1), 2)
                            ss(26) = myFormat(CrAmt0 * -1, 2)
                            If Len(Trim(Throw_Total_Footer(26))) = 0 Then Throw_Total_Footer(26) = 0
                            Throw_Total_Footer(26) = myFormat(CDbl(Throw_Total_Footer(26)) + CDbl(CrAmt0 * -1), 2)
                        Else
                            ss(25) = myFormat(CrQty0, 2)
                            If Len(Trim(Throw_Total_Footer(25))) = 0 Then Throw_Total_Footer(25) = 0
                            Throw_Total_Footer(25) = myFormat(CDbl(Throw_Total_Footer(25)) + CDbl(CrQty0), 2)
                            ss(26) = myFormat(CrAmt0, 2)
                            If Len(Trim(Throw_Total_Footer(26))) = 0 Then Throw_Total_Footer(26) = 0
                            Throw_Total_Footer(26) = myFormat(CDbl(Throw_Total_Footer(26)) + CDbl(CrAmt0), 2)
                        End If
                    Else
                        ' The quantity-only total goes to cell 13 and footer 13; like the months,
                        ' a negative sum is shown as its magnitude.
                        If CrQty0 < 0 Then
                            ss(13) = myFormat(CrQty0 * -1, 2)
                            If Len(Trim(Throw_Total_Footer(13))) = 0 Then Throw_Total_Footer(13) = 0
                            Throw_Total_Footer(13) = myFormat(CDbl(Throw_Total_Footer(13)) + CDbl(CrQty0 * -1), 2)
                        Else
                            ss(13) = myFormat(CrQty0, 2)
                            If Len(Trim(Throw_Total_Footer(13))) = 0 Then Throw_Total_Footer(13) = 0
                            Throw_Total_Footer(13) = myFormat(CDbl(Throw_Total_Footer(13)) + CDbl(CrQty0), 2)
                        End If
                    End If
                    ' The constructor uses ss(0) as the item text and the remaining entries as
                    ' subitems. The item keeps its own subitems built from those values, so
                    ' clearing and refilling ss for the next group does not change rows already
                    ' added.
                    Mastlist1 = New ListViewItem(ss)
                    ' The Tag holds fields separated by semicolons: a fixed prefix, the group
                    ' name, then every ReportFilters entry in order, each followed by ";". With
                    ' the name Shirts and filters Y, North, N, Y it becomes
                    ' "onclickItemwiseGrpMonthSaleAnalysis;Shirts;Y;North;N;Y;". A semicolon
                    ' inside a group name would add an extra field.
                    Mastlist1.Tag = "onclickItemwiseGrpMonthSaleAnalysis" & ";" & Chksql.Fields("nme").Value & ";"
                    ' All filter entries are appended, not only the four read here, so any reader
                    ' of the Tag sees the full filter list as it stood for this build.
                    For K As Integer = 0 To ReportFilters.Count - 1
                        Mastlist1.Tag = Mastlist1.Tag & ReportFilters(K) & ";"
                    Next
                    ' Rows are added in the name order returned by the group query.
                    MastList.Items.Add(Mastlist1)
                Else
                    ' Without show-all, a group appears only when its raw year totals are nonzero,
                    ' tested before any sign flip. Months that cancel hide the group: April 5
                    ' units for 50 and May -5 for -50 give CrQty0 = 0 and CrAmt0 = 0, so the group
                    ' is left out although its month cells would show 5 and 5. The test includes
                    ' CrAmt0 even when amounts are hidden, so a group with total quantity 0 but a
                    ' nonzero amount still appears.
                    If CrQty0 <> 0 Or CrAmt0 <> 0 Then
                        ss(0) = Chksql.Fields("nme").Value
                        ' From here to the Tag loop, the cell and footer code matches the show-all
                        ' branch block by block. A change to the column layout has to be made in
                        ' both places, or the two ReportFilters(2) settings would fill different
                        ' cells.
                        If ReportFilters(3) = "Y" Then
                            ' Same pairwise sign rule as in the show-all branch: quantity 2 with
                            ' amount -30 shows as -2 and 30, and those signed values are what the
                            ' footers receive.
                            If BkNo35 < 0 Or BkNo47 < 0 Then
                                ss(1) = myFormat(BkNo35 * -1, 2)
                                If Len(Trim(Throw_Total_Footer(1))) = 0 Then Throw_Total_Footer(1) = 0
                                Throw_Total_Footer(1) = myFormat(CDbl(Throw_Total_Footer(1)) + CDbl(BkNo35 * -1), 2)
                                ss(2) = myFormat(BkNo47 * -1, 2)
                                If Len(Trim(Throw_Total_Footer(2))) = 0 Then Throw_Total_Footer(2) = 0
                                Throw_Total_Footer(2) = myFormat(CDbl(Throw_Total_Footer(2)) + CDbl(BkNo47 * -1), 2)
                            Else
                                ss(1) = myFormat(BkNo35, 2)
                                If Len(Trim(Throw_Total_Footer(1))) = 0 Then Throw_Total_Footer(1) = 0
                                Throw_Total_Footer(1) = myFormat(CDbl(Throw_Total_Footer(1)) + CDbl(BkNo35), 2)
                                ss(2) = myFormat(BkNo47, 2)
                                If Len(Trim(Throw_Total_Footer(2))) = 0 Then Throw_Total_Footer(2) = 0
                                Throw_Total_Footer(2) = myFormat(CDbl(Throw_Total_Footer(2)) + CDbl(BkNo47), 2)
                            End If
                        Else
                            ' In quantity-only mode, cell 1 and footer 1 hold the first month's
                            ' quantity; the amount is never looked at here, even when it is
                            ' negative.
                            If BkNo35 < 0 Then
                                ss(1) = myFormat(BkNo35 * -1, 2)
                                If Len(Trim(Throw_Total_Footer(1))) = 0 Then Throw_Total_Footer(1) = 0
                                Throw_Total_Footer(1) = myFormat(CDbl(Throw_Total_Footer(1)) + CDbl(BkNo35 * -1), 2)
                            Else
                                ss(1) = myFormat(BkNo35, 2)
                                If Len(Trim(Throw_Total_Footer(1))) = 0 Then Throw_Total_Footer(1) = 0
                                Throw_Total_Footer(1) = myFormat(CDbl(Throw_Total_Footer(1)) + CDbl(BkNo35), 2)
                            End If
                        End If

                        ' Footer slots follow the cell numbers. With an April start, May's
                        ' quantity builds up in footer 3 with amounts and in footer 2 without.
                        If ReportFilters(3) = "Y" Then
                            If BkNo36 < 0 Or BkNo48 < 0 Then
                                ss(3) = myFormat(BkNo36 * -1, 2)
                                If Len(Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0
                                Throw_Total_Footer(3) = myFormat(CDbl(Throw_Total_Footer(3)) + CDbl(BkNo36 * -1), 2)
                                ss(4) = myFormat(BkNo48 * -1, 2)
                                If Len(Trim(Throw_Total_Footer(4))) = 0 Then Throw_Total_Footer(4) = 0
                                Throw_Total_Footer(4) = myFormat(CDbl(Throw_Total_Footer(4)) + CDbl(BkNo48 * -1), 2)
                            Else
                                ss(3) = myFormat(BkNo36, 2)
                                If Len(Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0
                                Throw_Total_Footer(3) = myFormat(CDbl(Throw_Total_Footer(3)) + CDbl(BkNo36), 2)
                                ss(4) = myFormat(BkNo48, 2)
                                If Len(Trim(Throw_Total_Footer(4))) = 0 Then Throw_Total_Footer(4) = 0
                                Throw_Total_Footer(4) = myFormat(CDbl(Throw_Total_Footer(4)) + CDbl(BkNo48), 2)
                            End If
                        Else
                            ' Without amounts, only the quantity's own sign decides the flip;
                            ' BkNo48 plays no part.
                            If BkNo36 < 0 Then
                                ss(2) = myFormat(BkNo36 * -1, 2)
                                If Len(Trim(Throw_Total_Footer(2))) = 0 Then Throw_Total_Footer(2) = 0
                                Throw_Total_Footer(2) = myFormat(CDbl(Throw_Total_Footer(2)) + CDbl(BkNo36 * -1), 2)
                            Else
                                ss(2) = myFormat(BkNo36, 2)
                                If Len(Trim(Throw_Total_Footer(2))) = 0 Then Throw_Total_Footer(2) = 0
                                Throw_Total_Footer(2) = myFormat(CDbl(Throw_Total_Footer(2)) + CDbl(BkNo36), 2)
                            End If
                        End If

                        ' Third month column: its quantity builds up in footer 5 (amount in footer
                        ' 6) with amounts, or in footer 3 without. Each footer thus holds the sum
                        ' of the values displayed in its column, whichever ReportFilters(2)
                        ' setting is used.
                        If ReportFilters(3) = "Y" Then
                            If BkNo37 < 0 Or BkNo49 < 0 Then
                                ss(5) = myFormat(BkNo37 * -1, 2)
                                If Len(Trim(Throw_Total_Footer(5))) = 0 Then Throw_Total_Footer(5) = 0
                                Throw_Total_Footer(5) = myFormat(CDbl(Throw_Total_Footer(5)) + CDbl(BkNo37 * -1), 2)
                                ss(6) = myFormat(BkNo49 * -1, 2)
                                If Len(Trim(Throw_Total_Footer(6))) = 0 Then Throw_Total_Footer(6) = 0
                                Throw_Total_Footer(6) = myFormat(CDbl(Throw_Total_Footer(6)) + CDbl(BkNo49 * -1), 2)
                            Else
                                ss(5) = myFormat(BkNo37, 2)
                                If Len(Trim(Throw_Total_Footer(5))) = 0 Then Throw_Total_Footer(5) = 0
                                Throw_Total_Footer(5) = myFormat(CDbl(Throw_Total_Footer(5)) + CDbl(BkNo37), 2)
                                ss(6) = myFormat(BkNo49, 2)
                                If Len(Trim(Throw_Total_Footer(6))) = 0 Then Throw_Total_Footer(6) = 0
                                Throw_Total_Footer(6) = myFormat(CDbl(Throw_Total_Footer(6)) + CDbl(BkNo49), 2)
                            End If
                        Else
                            If BkNo37 < 0 Then
                                ss(3) = myFormat(BkNo37 * -1, 2)
                                If Len(Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0
                                Throw_Total_Footer(3) = myFormat(CDbl(Throw_Total_Footer(3)) + CDbl(BkNo37 * -1), 2)
                            Else
                                ss(3) = myFormat(BkNo37, 2)
                                If Len(Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0
                                Throw_Total_Footer(3) = myFormat(CDbl(Throw_Total_Footer(3)) + CDbl(BkNo37), 2)
                            End If
                        End If

                        ' Fourth month: footers 7 and 8, or footer 4. Only groups that pass the
                        ' nonzero test reach this block, so with show-all off the footers add up
                        ' only the listed rows.
                        If ReportFilters(3) = "Y" Then
                            If BkNo38 < 0 Or BkNo50 < 0 Then
                                ss(7) = myFormat(BkNo38 * -1, 2)
                                If Len(Trim(Throw_Total_Footer(7))) = 0 Then Throw_Total_Footer(7) = 0
                                Throw_Total_Footer(7) = myFormat(CDbl(Throw_Total_Footer(7)) + CDbl(BkNo38 * -1), 2)
                                ss(8) = myFormat(BkNo50 * -1, 2)
                                If Len(Trim(Throw_Total_Footer(8))) = 0 Then Throw_Total_Footer(8) = 0
                                Throw_Total_Footer(8) = myFormat(CDbl(Throw_Total_Footer(8)) + CDbl(BkNo50 * -1), 2)
                            Else
                                ss(7) = myFormat(BkNo38, 2)
                                If Len(Trim(Throw_Total_Footer(7))) = 0 Then Throw_Total_Footer(7) = 0
                                Throw_Total_Footer(7) = myFormat(CDbl(Throw_Total_Footer(7)) + CDbl(BkNo38), 2)
                                ss(8) = myFormat(BkNo50, 2)
                                If Len(Trim(Throw_Total_Footer(8))) = 0 Then Throw_Total_Footer(8) = 0
                                Throw_Total_Footer(8) = myFormat(CDbl(Throw_Total_Footer(8)) + CDbl(BkNo50), 2)
                            End If
                        Else
                            If BkNo38 < 0 Then
                                ss(4) = myFormat(BkNo38 * -1, 2)
                                If Len(Trim(Throw_Total_Footer(4))) = 0 Then Throw_Total_Footer(4) = 0
                                Throw_Total_Footer(4) = myFormat(CDbl(Throw_Total_Footer(4)) + CDbl(BkNo38 * -1), 2)
                            Else
                                ss(4) = myFormat(BkNo38, 2)
                                If Len(Trim(Throw_Total_Footer(4))) = 0 Then Throw_Total_Footer(4) = 0
                                Throw_Total_Footer(4) = myFormat(CDbl(Throw_Total_Footer(4)) + CDbl(BkNo38), 2)
                            End If
                        End If

                        ' Fifth month: cells and footers 9 and 10 with amounts, or 5 without.
                        If ReportFilters(3) = "Y" Then
                            If BkNo39 < 0 Or BkNo51 < 0 Then
                                ss(9) = myFormat(BkNo39 * -1, 2)
                                If Len(Trim(Throw_Total_Footer(9))) = 0 Then Throw_Total_Footer(9) = 0
                                Throw_Total_Footer(9) = myFormat(CDbl(Throw_Total_Footer(9)) + CDbl(BkNo39 * -1), 2)
                                ss(10) = myFormat(BkNo51 * -1, 2)
                                If Len(Trim(Throw_Total_Footer(10))) = 0 Then Throw_Total_Footer(10) = 0
                                Throw_Total_Footer(10) = myFormat(CDbl(Throw_Total_Footer(10)) + CDbl(BkNo51 * -1), 2)
                            Else
                                ss(9) = myFormat(BkNo39, 2)
                                If Len(Trim(Throw_Total_Footer(9))) = 0 Then Throw_Total_Footer(9) = 0
                                Throw_Total_Footer(9) = myFormat(CDbl(Throw_Total_Footer(9)) + CDbl(BkNo39), 2)
                                ss(10) = myFormat(BkNo51, 2)
                                If Len(Trim(Throw_Total_Footer(10))) = 0 Then Throw_Total_Footer(10) = 0
                                Throw_Total_Footer(10) = myFormat(CDbl(Throw_Total_Footer(10)) + CDbl(BkNo51), 2)
                            End If
                        Else
                            If BkNo39 < 0 Then
                                ss(5) = myFormat(BkNo39 * -1, 2)
                                If Len(Trim(Throw_Total_Footer(5))) = 0 Then Throw_Total_Footer(5) = 0
                                Throw_Total_Footer(5) = myFormat(CDbl(Throw_Total_Footer(5)) + CDbl(BkNo39 * -1), 2)
                            Else
                                ss(5) = myFormat(BkNo39, 2)
                                If Len(Trim(Throw_Total_Footer(5))) = 0 Then Throw_Total_Footer(5) = 0
                                Throw_Total_Footer(5) = myFormat(CDbl(Throw_Total_Footer(5)) + CDbl(BkNo39), 2)
                            End If
                        End If

                        ' Sixth month: cells and footers 11 and 12, or 6.
                        If ReportFilters(3) = "Y" Then
                            If BkNo40 < 0 Or BkNo52 < 0 Then
                                ss(11) = myFormat(BkNo40 * -1, 2)
                                If Len(Trim(Throw_Total_Footer(11))) = 0 Then Throw_Total_Footer(11) = 0
                                Throw_Total_Footer(11) = myFormat(CDbl(Throw_Total_Footer(11)) + CDbl(BkNo40 * -1), 2)
                                ss(12) = myFormat(BkNo52 * -1, 2)
                                If Len(Trim(Throw_Total_Footer(12))) = 0 Then Throw_Total_Footer(12) = 0
                                Throw_Total_Footer(12) = myFormat(CDbl(Throw_Total_Footer(12)) + CDbl(BkNo52 * -1), 2)
                            Else
                                ss(11) = myFormat(BkNo40, 2)
                                If Len(Trim(Throw_Total_Footer(11))) = 0 Then Throw_Total_Footer(11) = 0
                                Throw_Total_Footer(11) = myFormat(CDbl(Throw_Total_Footer(11)) + CDbl(BkNo40), 2)
                                ss(12) = myFormat(BkNo52, 2)
                                If Len(Trim(Throw_Total_Footer(12))) = 0 Then Throw_Total_Footer(12) = 0
                                Throw_Total_Footer(12) = myFormat(CDbl(Throw_Total_Footer(12)) + CDbl(BkNo52), 2)
                            End If
                        Else
                            If BkNo40 < 0 Then
                                ss(6) = myFormat(BkNo40 * -1, 2)
                                If Len(Trim(Throw_Total_Footer(6))) = 0 Then Throw_Total_Footer(6) = 0
                                Throw_Total_Footer(6) = myFormat(CDbl(Throw_Total_Footer(6)) + CDbl(BkNo40 * -1), 2)
                            Else
                                ss(6) = myFormat(BkNo40, 2)
                                If Len(Trim(Throw_Total_Footer(6))) = 0 Then Throw_Total_Footer(6) = 0
                                Throw_Total_Footer(6) = myFormat(CDbl(Throw_Total_Footer(6)) + CDbl(BkNo40), 2)
                            End If
                        End If

                        ' Seventh month: cells and footers 13 and 14 with amounts. Without amounts
                        ' it uses 7, because 13 is the quantity-only total.
                        If ReportFilters(3) = "Y" Then
                            If BkNo41 < 0 Or BkNo53 < 0 Then
                                ss(13) = myFormat(BkNo41 * -1, 2)
                                If Len(Trim(Throw_Total_Footer(13))) = 0 Then Throw_Total_Footer(13) = 0
                                Throw_Total_Footer(13) = myFormat(CDbl(Throw_Total_Footer(13)) + CDbl(BkNo41 * -1), 2)
                                ss(14) = myFormat(BkNo53 * -1, 2)
                                If Len(Trim(Throw_Total_Footer(14))) = 0 Then Throw_Total_Footer(14) = 0
                                Throw_Total_Footer(14) = myFormat(CDbl(Throw_Total_Footer(14)) + CDbl(BkNo53 * -1), 2)
                            Else
                                ss(13) = myFormat(BkNo41, 2)
                                If Len(Trim(Throw_Total_Footer(13))) = 0 Then Throw_Total_Footer(13) = 0
                                Throw_Total_Footer(13) = myFormat(CDbl(Throw_Total_Footer(13)) + CDbl(BkNo41), 2)
                                ss(14) = myFormat(BkNo53, 2)
                                If Len(Trim(Throw_Total_Footer(14))) = 0 Then Throw_Total_Footer(14) = 0
                                Throw_Total_Footer(14) = myFormat(CDbl(Throw_Total_Footer(14)) + CDbl(BkNo53), 2)
                            End If
                        Else
                            If BkNo41 < 0 Then
                                ss(7) = myFormat(BkNo41 * -1, 2)
                                If Len(Trim(Throw_Total_Footer(7))) = 0 Then Throw_Total_Footer(7) = 0
                                Throw_Total_Footer(7) = myFormat(CDbl(Throw_Total_Footer(7)) + CDbl(BkNo41 * -1), 2)
                            Else
                                ss(7) = myFormat(BkNo41, 2)
                                If Len(Trim(Throw_Total_Footer(7))) = 0 Then Throw_Total_Footer(7) = 0
                                Throw_Total_Footer(7) = myFormat(CDbl(Throw_Total_Footer(7)) + CDbl(BkNo41), 2)
                            End If
                        End If

                        ' Eighth month: cells and footers 15 and 16, or 8.
                        If ReportFilters(3) = "Y" Then
                            If BkNo42 < 0 Or BkNo54 < 0 Then
                                ss(15) = myFormat(BkNo42 * -1, 2)
                                If Len(Trim(Throw_Total_Footer(15))) = 0 Then Throw_Total_Footer(15) = 0
                                Throw_Total_Footer(15) = myFormat(CDbl(Throw_Total_Footer(15)) + CDbl(BkNo42 * -1), 2)
                                ss(16) = myFormat(BkNo54 * -1, 2)
                                If Len(Trim(Throw_Total_Footer(16))) = 0 Then Throw_Total_Footer(16) = 0
                                Throw_Total_Footer(16) = myFormat(CDbl(Throw_Total_Footer(16)) + CDbl(BkNo54 * -1), 2)
                            Else
                                ss(15) = myFormat(BkNo42, 2)
                                If Len(Trim(Throw_Total_Footer(15))) = 0 Then Throw_Total_Footer(15) = 0
                                Throw_Total_Footer(15) = myFormat(CDbl(Throw_Total_Footer(15)) + CDbl(BkNo42), 2)
                                ss(16) = myFormat(BkNo54, 2)
                                If Len(Trim(Throw_Total_Footer(16))) = 0 Then Throw_Total_Footer(16) = 0
                                Throw_Total_Footer(16) = myFormat(CDbl(Throw_Total_Footer(16)) + CDbl(BkNo54), 2)
                            End If
                        Else
                            If BkNo42 < 0 Then
                                ss(8) = myFormat(BkNo42 * -1, 2)
                                If Len(Trim(Throw_Total_Footer(8))) = 0 Then Throw_Total_Footer(8) = 0
                                Throw_Total_Footer(8) = myFormat(CDbl(Throw_Total_Footer(8)) + CDbl(BkNo42 * -1), 2)
                            Else
                                ss(8) = myFormat(BkNo42, 2)
                                If Len(Trim(Throw_Total_Footer(8))) = 0 Then Throw_Total_Footer(8) = 0
                                Throw_Total_Footer(8) = myFormat(CDbl(Throw_Total_Footer(8)) + CDbl(BkNo42), 2)
                            End If
                        End If

                        ' Ninth month: cells and footers 17 and 18, or 9.
                        If ReportFilters(3) = "Y" Then
                            If BkNo43 < 0 Or BkNo55 < 0 Then
                                ss(17) = myFormat(BkNo43 * -1, 2)
                                If Len(Trim(Throw_Total_Footer(17))) = 0 Then Throw_Total_Footer(17) = 0
                                Throw_Total_Footer(17) = myFormat(CDbl(Throw_Total_Footer(17)) + CDbl(BkNo43 * -1), 2)
                                ss(18) = myFormat(BkNo55 * -1, 2)
                                If Len(Trim(Throw_Total_Footer(18))) = 0 Then Throw_Total_Footer(18) = 0
                                Throw_Total_Footer(18) = myFormat(CDbl(Throw_Total_Footer(18)) + CDbl(BkNo55 * -1), 2)
                            Else
                                ss(17) = myFormat(BkNo43, 2)
                                If Len(Trim(Throw_Total_Footer(17))) = 0 Then Throw_Total_Footer(17) = 0
                                Throw_Total_Footer(17) = myFormat(CDbl(Throw_Total_Footer(17)) + CDbl(BkNo43), 2)
                                ss(18) = myFormat(BkNo55, 2)
                                If Len(Trim(Throw_Total_Footer(18))) = 0 Then Throw_Total_Footer(18) = 0
                                Throw_Total_Footer(18) = myFormat(CDbl(Throw_Total_Footer(18)) + CDbl(BkNo55), 2)
                            End If
                        Else
                            If BkNo43 < 0 Then
                                ss(9) = myFormat(BkNo43 * -1, 2)
                                If Len(Trim(Throw_Total_Footer(9))) = 0 Then Throw_Total_Footer(9) = 0
                                Throw_Total_Footer(9) = myFormat(CDbl(Throw_Total_Footer(9)) + CDbl(BkNo43 * -1), 2)
                            Else
                                ss(9) = myFormat(BkNo43, 2)
                                If Len(Trim(Throw_Total_Footer(9))) = 0 Then Throw_Total_Footer(9) = 0
                                Throw_Total_Footer(9) = myFormat(CDbl(Throw_Total_Footer(9)) + CDbl(BkNo43), 2)
                            End If
                        End If

                        ' Tenth month: cells and footers 19 and 20, or 10.
                        If ReportFilters(3) = "Y" Then
                            If BkNo44 < 0 Or BkNo56 < 0 Then
                                ss(19) = myFormat(BkNo44 * -1, 2)
                                If Len(Trim(Throw_Total_Footer(19))) = 0 Then Throw_Total_Footer(19) = 0
                                Throw_Total_Footer(19) = myFormat(CDbl(Throw_Total_Footer(19)) + CDbl(BkNo44 * -1), 2)
                                ss(20) = myFormat(BkNo56 * -1, 2)
                                If Len(Trim(Throw_Total_Footer(20))) = 0 Then Throw_Total_Footer(20) = 0
                                Throw_Total_Footer(20) = myFormat(CDbl(Throw_Total_Footer(20)) + CDbl(BkNo56 * -1), 2)
                            Else
                                ss(19) = myFormat(BkNo44, 2)
                                If Len(Trim(Throw_Total_Footer(19))) = 0 Then Throw_Total_Footer(19) = 0
                                Throw_Total_Footer(19) = myFormat(CDbl(Throw_Total_Footer(19)) + CDbl(BkNo44), 2)
                                ss(20) = myFormat(BkNo56, 2)
                                If Len(Trim(Throw_Total_Footer(20))) = 0 Then Throw_Total_Footer(20) = 0
                                Throw_Total_Footer(20) = myFormat(CDbl(Throw_Total_Footer(20)) + CDbl(BkNo56), 2)
                            End If
                        Else
                            If BkNo44 < 0 Then
                                ss(10) = myFormat(BkNo44 * -1, 2)
                                If Len(Trim(Throw_Total_Footer(10))) = 0 Then Throw_Total_Footer(10) = 0
                                Throw_Total_Footer(10) = myFormat(CDbl(Throw_Total_Footer(10)) + CDbl(BkNo44 * -1), 2)
                            Else
                                ss(10) = myFormat(BkNo44, 2)
                                If Len(Trim(Throw_Total_Footer(10))) = 0 Then Throw_Total_Footer(10) = 0
                                Throw_Total_Footer(10) = myFormat(CDbl(Throw_Total_Footer(10)) + CDbl(BkNo44), 2)
                            End If
                        End If

                        ' Eleventh month: cells and footers 21 and 22, or 11.
                        If ReportFilters(3) = "Y" Then
                            If BkNo45 < 0 Or BkNo57 < 0 Then
                                ss(21) = myFormat(BkNo45 * -1, 2)
                                If Len(Trim(Throw_Total_Footer(21))) = 0 Then Throw_Total_Footer(21) = 0
                                Throw_Total_Footer(21) = myFormat(CDbl(Throw_Total_Footer(21)) + CDbl(BkNo45 * -1), 2)
                                ss(22) = myFormat(BkNo57 * -1, 2)
                                If Len(Trim(Throw_Total_Footer(22))) = 0 Then Throw_Total_Footer(22) = 0
                                Throw_Total_Footer(22) = myFormat(CDbl(Throw_Total_Footer(22)) + CDbl(BkNo57 * -1), 2)
                            Else
                                ss(21) = myFormat(BkNo45, 2)
                                If Len(Trim(Throw_Total_Footer(21))) = 0 Then Throw_Total_Footer(21) = 0
                                Throw_Total_Footer(21) = myFormat(CDbl(Throw_Total_Footer(21)) + CDbl(BkNo45), 2)
                                ss(22) = myFormat(BkNo57, 2)
                                If Len(Trim(Throw_Total_Footer(22))) = 0 Then Throw_Total_Footer(22) = 0
                                Throw_Total_Footer(22) = myFormat(CDbl(Throw_Total_Footer(22)) + CDbl(BkNo57), 2)
                            End If
                        Else
                            If BkNo45 < 0 Then
                                ss(11) = myFormat(BkNo45 * -1, 2)
                                If Len(Trim(Throw_Total_Footer(11))) = 0 Then Throw_Total_Footer(11) = 0
                                Throw_Total_Footer(11) = myFormat(CDbl(Throw_Total_Footer(11)) + CDbl(BkNo45 * -1), 2)
                            Else
                                ss(11) = myFormat(BkNo45, 2)
                                If Len(Trim(Throw_Total_Footer(11))) = 0 Then Throw_Total_Footer(11) = 0
                                Throw_Total_Footer(11) = myFormat(CDbl(Throw_Total_Footer(11)) + CDbl(BkNo45), 2)
                            End If
                        End If

                        ' Twelfth and last month: cells and footers 23 and 24, or 12; the totals
                        ' that follow take the remaining slots.
                        If ReportFilters(3) = "Y" Then
                            If BkNo46 < 0 Or BkNo58 < 0 Then
                                ss(23) = myFormat(BkNo46 * -1, 2)
                                If Len(Trim(Throw_Total_Footer(23))) = 0 Then Throw_Total_Footer(23) = 0
                                Throw_Total_Footer(23) = myFormat(CDbl(Throw_Total_Footer(23)) + CDbl(BkNo46 * -1), 2)
                                ss(24) = myFormat(BkNo58 * -1, 2)
                                If Len(Trim(Throw_Total_Footer(24))) = 0 Then Throw_Total_Footer(24) = 0
                                Throw_Total_Footer(24) = myFormat(CDbl(Throw_Total_Footer(24)) + CDbl(BkNo58 * -1), 2)
                            Else
                                ss(23) = myFormat(BkNo46, 2)
                                If Len(Trim(Throw_Total_Footer(23))) = 0 Then Throw_Total_Footer(23) = 0
                                Throw_Total_Footer(23) = myFormat(CDbl(Throw_Total_Footer(23)) + CDbl(BkNo46), 2)
                                ss(24) = myFormat(BkNo58, 2)
                                If Len(Trim(Throw_Total_Footer(24))) = 0 Then Throw_Total_Footer(24) = 0
                                Throw_Total_Footer(24) = myFormat(CDbl(Throw_Total_Footer(24)) + CDbl(BkNo58), 2)
                            End If
                        Else
                            If BkNo46 < 0 Then
                                ss(12) = myFormat(BkNo46 * -1, 2)
                                If Len(Trim(Throw_Total_Footer(12))) = 0 Then Throw_Total_Footer(12) = 0
                                Throw_Total_Footer(12) = myFormat(CDbl(Throw_Total_Footer(12)) + CDbl(BkNo46 * -1), 2)
                            Else
                                ss(12) = myFormat(BkNo46, 2)
                                If Len(Trim(Throw_Total_Footer(12))) = 0 Then Throw_Total_Footer(12) = 0
                                Throw_Total_Footer(12) = myFormat(CDbl(Throw_Total_Footer(12)) + CDbl(BkNo46), 2)
                            End If
                        End If

                        ' This block is reached only when CrQty0 or CrAmt0 is nonzero, so one of
                        ' the two total cells may still read zero here, e.g. quantity 0 with
                        ' amount 40.
                        If ReportFilters(3) = "Y" Then
                            If CrQty0 < 0 Or CrAmt0 < 0 Then
                                ss(25) = myFormat(CrQty0 * -1, 2)
                                If Len(Trim(Throw_Total_Footer(25))) = 0 Then Throw_Total_Footer(25) = 0
                                Throw_Total_Footer(25) = myFormat(CDbl(Throw_Total_Footer(25)) + CDbl(CrQty0 * -1), 2)
                                ss(26) = myFormat(CrAmt0 * -1, 2)
                                If Len(Trim(Throw_Total_Footer(26))) = 0 Then Throw_Total_Footer(26) = 0
                                Throw_Total_Footer(26) = myFormat(CDbl(Throw_Total_Footer(26)) + CDbl(CrAmt0 * -1), 2)
                            Else
                                ss(25) = myFormat(CrQty0, 2)
                                If Len(Trim(Throw_Total_Footer(25))) = 0 Then Throw_Total_Footer(25) = 0
                                Throw_Total_Footer(25) = myFormat(CDbl(Throw_Total_Footer(25)) + CDbl(CrQty0), 2)
                                ss(26) = myFormat(CrAmt0, 2)
                                If Len(Trim(Throw_Total_Footer(26))) = 0 Then Throw_Total_Footer(26) = 0
                                Throw_Total_Footer(26) = myFormat(CDbl(Throw_Total_Footer(26)) + CDbl(CrAmt0), 2)
                            End If
                        Else
                            ' Quantity-only total: a group admitted only because of its amount
                            ' shows 0 in cell 13 and adds nothing to footer 13.
                            If CrQty0 < 0 Then
                                ss(13) = myFormat(CrQty0 * -1, 2)
                                If Len(Trim(Throw_Total_Footer(13))) = 0 Then Throw_Total_Footer(13) = 0
                                Throw_Total_Footer(13) = myFormat(CDbl(Throw_Total_Footer(13)) + CDbl(CrQty0 * -1), 2)
                            Else
                                ss(13) = myFormat(CrQty0, 2)
                                If Len(Trim(Throw_Total_Footer(13))) = 0 Then Throw_Total_Footer(13) = 0
                                Throw_Total_Footer(13) = myFormat(CDbl(Throw_Total_Footer(13)) + CDbl(CrQty0), 2)
                            End If
                        End If
                        ' Built and tagged exactly like a show-all row, so code reading the Tag
                        ' gets the same layout under both settings, with ReportFilters(2) itself
                        ' among the appended values.
                        Mastlist1 = New ListViewItem(ss)
                        Mastlist1.Tag = "onclickItemwiseGrpMonthSaleAnalysis" & ";" & Chksql.Fields("nme").Value & ";"
                        For K As Integer = 0 To ReportFilters.Count - 1
                            Mastlist1.Tag = Mastlist1.Tag & ReportFilters(K) & ";"
                        Next
                        MastList.Items.Add(Mastlist1)
                    End If
                End If
                ' Advances to the next group on both branches, including groups skipped by the
                ' nonzero test; without it the outer loop would never reach EOF.
                Chksql.MoveNext()
            Loop
        End If

        ' Runs after both paths: it sets tmpentercnt and reportAbort to True, hides the progress
        ' bar and lets pending window messages run so the final state paints. Because reportAbort
        ' is left True, a later build whose flag is not cleared first exits its group loop on the
        ' first row.
        tmpentercnt = True
        reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub
End Class
