' Builds a party-wise monthly sales grid in a ListView. Each account gets one row, with a quantity
' column and optionally an amount column for every month in the chosen range, then total columns,
' while a footer array keeps running column totals. The method first lays out the columns from the
' filter list. It then runs one grouped query that returns a row per account, unit, MC code and
' month, ordered by account name. For each of those rows a second query sums sale and return
' figures into twelve month accumulators, and a finished row is written whenever the account code
' changes. ByRef arguments and AppGlobals flags carry the shared state: ReportReload and
' RefreshReport guard repeat calls, reportAbort stops the row loop, and Throw_Total_Footer holds
' totals indexed by column.
Partial Public Class SaleAnalysRepModule

    ''' <summary>
    ''' ReportFilters is read by position. Entry 0 is the account mode, 1 the account group and 2
    ''' the account name or category. Entry 3 is the item mode, with 4 and 5 the item group and
    ''' name. Entry 6 is the MC mode, with 7 and 8 the MC group and name. Entries 9 and 10 are the
    ''' from and to values. Entry 11 is only copied into row tags. Entry 12 selects Main, Alternate
    ''' or Sub unit, and entry 13 equal to "Y" adds amount columns.
    ''' </summary>
    Public Sub loadSale_Analysis_PartyWise_Month(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' Counts main-query rows for the progress bar; it is set to 1 just before the loop.
        Dim irow As Long

        ' With the refresh box ticked, a call made while ReportReload is already True only raises
        ' the two global flags, hides the bar and returns. The caller must set ReportReload back
        ' to False to get a rebuild.
        If RefreshReport.Checked And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            Exit Sub
        End If
        ' Marks that a build has started, so the guard above turns away the next call until the
        ' caller resets the flag.
        ReportReload = True

        LableHading.Text = "Party Wise Sales (Monthly)"
        ' Columns are cleared as well as items because the column set depends on the unit choice,
        ' the month range and the amount flag.
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()


        ' Blank footer entries count as zero in the running totals below, so footer slots must
        ' start empty or numeric before any row is flushed.
        Call modMain.Clear_Label(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        Dim gcondstr As String = ""

        ' The group code text is later placed directly before "-1" inside an IN list. It must
        ' therefore be empty or end with a comma for the SQL to parse; an empty value gives "in (
        ' -1 )".
        If ReportFilters.Item(0) = "GROUP" Then gcondstr = modMain.gMasterGroupCode(ReportFilters.Item(1), False)

        Dim oldirow As Double = 0
        Dim ShowTMon As Integer = 0
        Dim ColCnt As Integer = 0
        Dim wheretype As String = ""
        Dim SelectQuery As String
        Dim MakeCaptionMonth() As String

        ' The date-range text built here is reused unchanged in both the main query and every
        ' per-row detail query, so both queries cover the same period.
        If AppGlobals.Comp_CompanyDateType = CDTAC Then
            wheretype = modMain.ADDFilters(ReportFilters(9), ReportFilters(10))
        Else
            wheretype = modMain.ADDFiltersByDate(ReportFilters(9), ReportFilters(10))
        End If


        ' Column 0 always holds the account name. When a unit is chosen, column 1 holds it, and
        ' the month columns start at index 1 or 2 accordingly.
        MastList.Columns.Add("Account Name", 330, HorizontalAlignment.Left)
        If ReportFilters.Item(12) = "Main" Then
            MastList.Columns.Add("Main Unit", 60, HorizontalAlignment.Left)
        ElseIf ReportFilters.Item(12) = "Alternate" Then
            MastList.Columns.Add(" Alt Unit", 60, HorizontalAlignment.Left)
        ElseIf ReportFilters.Item(12) = "Sub" Then
            MastList.Columns.Add(" Sub Unit", 60, HorizontalAlignment.Left)
        End If

        ' Gives 25 slots (0 to 24). Twelve months with both quantity and amount captions need 24,
        ' so a full year with amounts fits with one slot left empty.
        ReDim MakeCaptionMonth(24)

        ' The four branches turn the from and to month numbers into an ordered caption list. For
        ' example, from 4 to 9 gives April to September in one pass. Only the third branch wraps
        ' past December.
        If GetMonthNo(ReportFilters.Item(9)) > 3 And GetMonthNo(ReportFilters.Item(10)) > 4 Then

            For ShowTMon = GetMonthNo(ReportFilters.Item(9)) To GetMonthNo(ReportFilters.Item(10))
                MakeCaptionMonth(ColCnt) = GetMonthName(ShowTMon, False) & " Qty."
                ColCnt = ColCnt + 1
                If ReportFilters.Item(13) = "Y" Then
                    MakeCaptionMonth(ColCnt) = GetMonthName(ShowTMon, False) & " Amt."
                    ColCnt = ColCnt + 1
                End If
            Next
        ElseIf GetMonthNo(ReportFilters.Item(9)) < 4 And GetMonthNo(ReportFilters.Item(10)) < 4 Then

            ' Both months fall in January to March, so the range runs straight, for example 1 to 3
            ' gives January, February, March.
            For ShowTMon = GetMonthNo(ReportFilters.Item(9)) To GetMonthNo(ReportFilters.Item(10))
                MakeCaptionMonth(ColCnt) = GetMonthName(ShowTMon, False) & " Qty."
                ColCnt = ColCnt + 1
                If ReportFilters.Item(13) = "Y" Then
                    MakeCaptionMonth(ColCnt) = GetMonthName(ShowTMon, False) & " Amt."
                    ColCnt = ColCnt + 1
                End If
            Next
        ElseIf GetMonthNo(ReportFilters.Item(9)) > 3 And GetMonthNo(ReportFilters.Item(10)) < 4 Then

            ' A start of April or later with an end before April spans the year end. From 4 to 3
            ' this loop adds April to December (9 months), and the next loop adds January to
            ' March, 12 months in all, or 24 captions with amounts.
            For ShowTMon = GetMonthNo(ReportFilters.Item(9)) To 12
                MakeCaptionMonth(ColCnt) = GetMonthName(ShowTMon, False) & " Qty."
                ColCnt = ColCnt + 1
                If ReportFilters.Item(13) = "Y" Then
                    MakeCaptionMonth(ColCnt) = GetMonthName(ShowTMon, False) & " Amt."
                    ColCnt = ColCnt + 1
                End If
            Next
            ' Second half of the year-end wrap, from January up to the end month.
            For ShowTMon = 1 To GetMonthNo(ReportFilters.Item(10))
                MakeCaptionMonth(ColCnt) = GetMonthName(ShowTMon, False) & " Qty."
                ColCnt = ColCnt + 1
                If ReportFilters.Item(13) = "Y" Then
                    MakeCaptionMonth(ColCnt) = GetMonthName(ShowTMon, False) & " Amt."
                    ColCnt = ColCnt + 1
                End If
            Next
        Else
            ' Covers the remaining pairs, such as from 4 to 4, or from 1 to 6, which runs January
            ' to June in one straight pass.
            For ShowTMon = GetMonthNo(ReportFilters.Item(9)) To GetMonthNo(ReportFilters.Item(10))
                MakeCaptionMonth(ColCnt) = GetMonthName(ShowTMon, False) & " Qty."
                ColCnt = ColCnt + 1
                If ReportFilters.Item(13) = "Y" Then
                    MakeCaptionMonth(ColCnt) = GetMonthName(ShowTMon, False) & " Amt."
                    ColCnt = ColCnt + 1
                End If


            Next
        End If


        Dim capIdx As Integer
        ' Unfilled caption slots compare equal to Nothing and are skipped, so only the months
        ' actually chosen become columns. Each month's Qty column is immediately followed by its
        ' Amt column when amounts are on.
        For capIdx = 0 To UBound(MakeCaptionMonth)
            If MakeCaptionMonth(capIdx) <> Nothing Then
                MastList.Columns.Add(MakeCaptionMonth(capIdx), 100, HorizontalAlignment.Right)
            End If
        Next

        ' The total columns always come after the month columns. The month walk below stops
        ' advancing when it reaches "Total Qty", so its lookups never run past the last column.
        MastList.Columns.Add("Total Qty", 100, HorizontalAlignment.Right)
        If ReportFilters.Item(13) = "Y" Then
            MastList.Columns.Add("Total Amt", 100, HorizontalAlignment.Right)
        End If
        Call modMain.setheader(MastList)
        Dim Colno As Integer = 0

        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        ' One string per cell of a row, with room for up to 101 columns. The whole array is handed
        ' to each new ListViewItem, so only its first entries reach visible cells.
        Dim sitm(100) As String
        Dim itm As ListViewItem

        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        MastList.BeginUpdate()

        ' Holds the account code of the account currently being accumulated; it is written into
        ' each row's tag.
        Dim inmcode As Integer = 0
        ' qty and libalqty hold one detail row's sale and return quantities, and SubTotQtyValue
        ' holds their sum. totalamount, amount and netamount are the matching sale, return and net
        ' amounts.
        Dim qty As Double = 0, libalqty As Double = 0, SubTotQtyValue As Double = 0
        Dim totalamount As Double = 0, amount As Double = 0, netamount As Double = 0
        Dim mastername As String = "", munit As String = "", aunit As String = "", sunit As String = ""
        ' Despite the names, these hold the whole-period quantity and amount for the current
        ' account: the sum of all twelve month accumulators, not April alone.
        Dim TSqtyApr As Double = 0, TSamtApr As Double = 0

        ' One quantity and one amount accumulator per calendar month. They are filled from the
        ' detail query and zeroed after each account's row is written.
        Dim SqtyApr As Double = 0, SqtyMay As Double = 0, SqtyJun As Double = 0, SqtyJul As Double = 0, SqtyAug As Double = 0, SqtySep As Double = 0, SqtyOct As Double = 0, SqtyNov As Double = 0, SqtyDec As Double = 0, SqtyJan As Double = 0, SqtyFeb As Double = 0, SqtyMar As Double = 0
        Dim SamtApr As Double = 0, SamtMay As Double = 0, SamtJun As Double = 0, SamtJul As Double = 0, SamtAug As Double = 0, SamtSep As Double = 0, SamtOct As Double = 0, SamtNov As Double = 0, SamtDec As Double = 0, SamtJan As Double = 0, SamtFeb As Double = 0, SamtMar As Double = 0


        Dim fmon As Integer = GetMonthNo(ReportFilters.Item(9))
        Dim tmon As Integer = GetMonthNo(ReportFilters.Item(10))
        ' Header 4 describes the item filter from entries 3 to 5. No case matches for an unknown
        ' mode, and the label keeps whatever text it had.
        If ReportFilters.Item(3) = "ONE" Then Lbl_Header4.Text = "Item Name : " & ReportFilters.Item(5) Else If ReportFilters.Item(3) = "GROUP" Then Lbl_Header4.Text = "Item Group : " & ReportFilters.Item(4) Else If ReportFilters.Item(3) = "ALL" Then Lbl_Header4.Text = "Item : All Items " Else If ReportFilters.Item(3) = "SELECTED" Then Lbl_Header4.Text = "Item : Selected " Else If ReportFilters.Item(3) = "CATEGORY" Then Lbl_Header4.Text = "Category Name : " & ReportFilters.Item(5)
        ' Header 2 describes the account filter from entries 0 to 2, using the same mode words
        ' that pick the account clause in the query.
        If ReportFilters.Item(0) = "ONE" Then Lbl_Header2.Text = "Account Name : " & ReportFilters.Item(2) Else If ReportFilters.Item(0) = "GROUP" Then Lbl_Header2.Text = "Account Group : " & ReportFilters.Item(1) Else If ReportFilters.Item(0) = "ALL" Then Lbl_Header2.Text = "Account : All Accounts " Else If ReportFilters.Item(0) = "SELECTED" Then Lbl_Header2.Text = "Account : Selected " Else If ReportFilters.Item(0) = "CATEGORY" Then Lbl_Header2.Text = "Account Category : " & ReportFilters.Item(2)
        ' Header 3 describes the MC filter from entries 6 to 8. This filter has no CATEGORY case.
        If ReportFilters.Item(6) = "ONE" Then Lbl_Header3.Text = "MC Name : " & ReportFilters.Item(8) Else If ReportFilters.Item(6) = "GROUP" Then Lbl_Header3.Text = "MC Group : " & ReportFilters.Item(7) Else If ReportFilters.Item(6) = "ALL" Then Lbl_Header3.Text = "MC : All MCs " Else If ReportFilters.Item(6) = "SELECTED" Then Lbl_Header3.Text = "MC : Selected "
        ' Header 5 shows entries 9 and 10 exactly as given, which are the same values passed to
        ' the date filter and to GetMonthNo.
        Lbl_Header5.Text = "From : " & ReportFilters.Item(9) & " To : " & ReportFilters.Item(10)

        Dim rssalemain As ADODB.Recordset

        ' The inner select is grouped and wrapped as "mm" so the outer query can sort by the
        ' computed name column.
        SelectQuery = " select * from ( select  "

        ' Under Acc_Model the month expression uses quoted DatePart syntax and gets no alias, so
        ' later code reads it by position as Fields(0). The other model aliases it "month" and
        ' reads it by name.
        If AppModel = "Acc_Model" Then

            SelectQuery = SelectQuery & "  DatePart('m',dated),"

        Else

            SelectQuery = SelectQuery & "  DatePart(M,dated) as month,"

        End If

        ' v80 is the account code and drives both the filters and the row break. The correlated
        ' lookup into master1 returns the account's name as iname.
        SelectQuery = SelectQuery & "  mastercode2,v80,(select name from master1 as m where m.code=tran2.v80) as iname"
        ' Only the chosen unit's name is selected. The reads later on must ask for the same alias
        ' (munit, aunit or sunit), or the field lookup fails.
        If ReportFilters.Item(12) = "Main" Then
            SelectQuery = SelectQuery & "  ,(select name from master1 as m where m.code=tran2.v4) as munit"
        End If
        If ReportFilters.Item(12) = "Alternate" Then
            SelectQuery = SelectQuery & "  ,(select name from master1 as m where m.code=tran2.v7) as aunit"
        End If
        If ReportFilters.Item(12) = "Sub" Then
            SelectQuery = SelectQuery & "  ,(select name from master1 as m where m.code=tran2.v10) as sunit"
        End If
        ' Takes only lines with trantype 1 and voucher types 9 and 3. The detail query treats type
        ' 9 as sales and type 3 as returns.
        SelectQuery = SelectQuery & "  from tran2 where vchtype in(9,3)  and trantype=1 and " & wheretype & " "

        ' Each account mode adds at most one restriction on v80. For a single account the name may
        ' match either the name or the alias of a master with mastertype 2, and single quotes are
        ' doubled.
        If ReportFilters.Item(0) = "ONE" Then
            SelectQuery = SelectQuery & " and v80 in  (select code from master1 where mastertype=2 and  (name='" & Replace(CStr(ReportFilters.Item(2)), "'", "''") & "' or alias='" & Replace(CStr(ReportFilters.Item(2)), "'", "''") & "')) "
        ElseIf ReportFilters.Item(0) = "GROUP" Then
            ' The trailing -1 keeps the IN list non-empty when the group code text is empty.
            SelectQuery = SelectQuery & " and v80 in (select code from master1 where mastertype=2 and parentgrp in (" & gcondstr & " -1 )) "
        ElseIf ReportFilters.Item(0) = "ALL" Then
            SelectQuery = SelectQuery & " "

        ElseIf ReportFilters.Item(0) = "SELECTED" Then
            ' The preselected account list is inserted as raw text. It must already be a
            ' comma-separated list of codes.
            SelectQuery = SelectQuery & " and v80 in (" & AppGlobals.TempSelectedAccount & ") "

        ElseIf ReportFilters.Item(0) = "CATEGORY" Then
            ' The category name is converted to a code with type 101 before being matched against
            ' mastercategory.
            SelectQuery = SelectQuery & " and v80 in (select mastercode from mastercategory where catecode=" & AppGlobals.MasterName2Code(ReportFilters.Item(2), 101, 0) & ") "
        End If

        ' MC filtering works on mastercode2 against masters of type 11, following the same ONE,
        ' GROUP, ALL and SELECTED pattern as the account filter.
        If ReportFilters.Item(6) = "ONE" Then

            SelectQuery = SelectQuery & " and  mastercode2 in (select code from master1 where  mastertype=11  and (name='" & Replace(CStr(ReportFilters.Item(8)), "'", "''") & "' or alias='" & Replace(CStr(ReportFilters.Item(8)), "'", "''") & "') ) "

        ElseIf ReportFilters.Item(6) = "GROUP" Then
            ' As with the account group, the group code text sits right before -1 and needs a
            ' trailing comma when it is not empty.
            SelectQuery = SelectQuery & " and mastercode2 in (select code from master1 where mastertype=11 and parentgrp in (" & gPlaceOfSupplyGroupCode(ReportFilters.Item(7)) & "-1)) "
        ElseIf ReportFilters.Item(6) = "ALL" Then
            SelectQuery = SelectQuery & ""
        ElseIf ReportFilters.Item(6) = "SELECTED" Then
            SelectQuery = SelectQuery & " and mastercode2 in (" & AppGlobals.TempSelectedMC & ") "
        End If
        ' Grouping by account, unit, MC code and month gives one row per distinct combination. One
        ' account can therefore produce many consecutive rows, one per month, per MC and per unit.
        SelectQuery = SelectQuery & "  group by v80"


        If ReportFilters.Item(12) = "Main" Then
            SelectQuery = SelectQuery & " ,v4"
        End If
        If ReportFilters.Item(12) = "Alternate" Then
            SelectQuery = SelectQuery & "  ,v7"
        End If
        If ReportFilters.Item(12) = "Sub" Then
            SelectQuery = SelectQuery & "  ,v10"
        End If

        SelectQuery = SelectQuery & " ,mastercode2,"
        ' The month expression in the GROUP BY must match the one in the select list for each
        ' model, so the two AppModel branches are kept in step.
        If AppModel = "Acc_Model" Then

            SelectQuery = SelectQuery & " DatePart('m',dated) "

        Else

            SelectQuery = SelectQuery & " DatePart(M,dated) "

        End If
        ' Row breaks below compare account codes between consecutive rows. This ordering by name
        ' is what brings each account's rows together.
        SelectQuery = SelectQuery & " ) as mm order by iname"
        rssalemain = New ADODB.Recordset
        ' The result is walked once from start to end. Its RecordCount is used as the denominator
        ' for the progress bar.
        rssalemain = QueryExecutor.RunSqlQueryReturn(SelectQuery, 1)

        ' Starting at 1 makes the bar show progress for the current row. With 50 rows the first
        ' shows 1/50*100 = 2 and the last shows 100.
        irow = 1


        ' Each pass handles one account/unit/MC/month row. It first flushes the previous account
        ' if the code changed, then adds this row's detail sums, then records this row's account
        ' details.
        While rssalemain.EOF <> True
            ' Checked once per row. The method never clears reportAbort and sets it True on exit,
            ' so the flag must be False when the loop starts or the loop stops at the first row
            ' and leaves the list as built so far.
            If AppGlobals.reportAbort = True Then
                MastList.EndUpdate()
                PrgressBar.Visible = False
                Exit Sub
            End If

            PrgressBar.Value = irow / rssalemain.RecordCount * 100


            irow = irow + 1

            Dim queryrec As String
            Dim rssaledetail As ADODB.Recordset

            ' A change of account code closes the previous account. On the very first row oldirow
            ' is still 0, so a flush runs with empty name and zero totals, and the display test
            ' below keeps that empty row out of the list.
            If oldirow <> rssalemain.Fields("v80").Value Then
                ' Only slots 0 to 20 are blanked here.
                sitm(0) = "" : sitm(1) = "" : sitm(2) = "" : sitm(3) = "" : sitm(4) = "" : sitm(5) = "" : sitm(6) = "" : sitm(7) = "" : sitm(8) = "" : sitm(9) = "" : sitm(10) = "" : sitm(11) = "" : sitm(12) = "" : sitm(13) = "" : sitm(14) = "" : sitm(15) = "" : sitm(16) = "" : sitm(17) = "" : sitm(18) = "" : sitm(19) = "" : sitm(20) = ""

                ' Colno walks the list columns left to right, and each filled cell advances it, so
                ' the cell index always equals the column it belongs to.
                Colno = 0
                sitm(Colno) = mastername
                Colno = Colno + 1

                If ReportFilters.Item(12) = "Main" Then
                    sitm(Colno) = munit
                    Colno = Colno + 1
                ElseIf ReportFilters.Item(12) = "Alternate" Then
                    sitm(Colno) = aunit
                    Colno = Colno + 1
                ElseIf ReportFilters.Item(12) = "Sub" Then
                    sitm(Colno) = sunit
                    Colno = Colno + 1
                End If

                ' Each pass checks the columns against the months in April-to-March order and
                ' advances past any that match. Repeating the pass 25 times lets month columns in
                ' other orders be consumed. For January to June, the first pass fills Jan, Feb and
                ' Mar, and the second fills Apr, May and Jun. Extra passes do nothing once Colno
                ' stands on "Total Qty".
                For numm As Integer = 0 To UBound(MakeCaptionMonth)

                    ' Matching is by exact caption text such as "April Qty.", so the names
                    ' GetMonthName returned when the columns were built must be these full month
                    ' names.
                    If MastList.Columns.Item(Colno).Text = "April Qty." Then
                        sitm(Colno) = FormatNumberLength(SqtyApr, 2)
                        ' A blank footer slot is set to 0 first. Each cell value is then added to
                        ' its column's running total and the result is stored back as formatted
                        ' text, so after the last row each slot holds that column's report total.
                        If Len(Trim(Throw_Total_Footer(Colno))) = 0 Then Throw_Total_Footer(Colno) = 0
                        Throw_Total_Footer(Colno) = FormatNumberLength(Throw_Total_Footer(Colno) + SqtyApr, 2)
                        Colno = Colno + 1
                    End If
                    ' Amount cells are only looked for when amounts are on. Without them there are
                    ' no Amt columns, and each Qty match moves straight on to the next month's Qty
                    ' column.
                    If ReportFilters.Item(13) = "Y" Then
                        If MastList.Columns.Item(Colno).Text = "April Amt." Then
                            sitm(Colno) = FormatNumberLength(SamtApr, 2)
                            If Len(Trim(Throw_Total_Footer(Colno))) = 0 Then Throw_Total_Footer(Colno) = 0
                            Throw_Total_Footer(Colno) = FormatNumberLength(Throw_Total_Footer(Colno) + SamtApr, 2)
                            Colno = Colno + 1
                        End If
                    End If
                    If MastList.Columns.Item(Colno).Text = "May Qty." Then
                        sitm(Colno) = FormatNumberLength(SqtyMay, 2)
                        If Len(Trim(Throw_Total_Footer(Colno))) = 0 Then Throw_Total_Footer(Colno) = 0
                        Throw_Total_Footer(Colno) = FormatNumberLength(Throw_Total_Footer(Colno) + SqtyMay, 2)
                        Colno = Colno + 1
                    End If
                    If ReportFilters.Item(13) = "Y" Then
                        If MastList.Columns.Item(Colno).Text = "May Amt." Then
                            sitm(Colno) = FormatNumberLength(SamtMay, 2)
                            If Len(Trim(Throw_Total_Footer(Colno))) = 0 Then Throw_Total_Footer(Colno) = 0
                            Throw_Total_Footer(Colno) = FormatNumberLength(Throw_Total_Footer(Colno) + SamtMay, 2)
                            Colno = Colno + 1
                        End If
                    End If
                    If MastList.Columns.Item(Colno).Text = "June Qty." Then
                        sitm(Colno) = FormatNumberLength(SqtyJun, 2)
                        If Len(Trim(Throw_Total_Footer(Colno))) = 0 Then Throw_Total_Footer(Colno) = 0
                        Throw_Total_Footer(Colno) = FormatNumberLength(Throw_Total_Footer(Colno) + SqtyJun, 2)
                        Colno = Colno + 1
                    End If
                    If ReportFilters.Item(13) = "Y" Then
                        If MastList.Columns.Item(Colno).Text = "June Amt." Then
                            sitm(Colno) = FormatNumberLength(SamtJun, 2)
                            If Len(Trim(Throw_Total_Footer(Colno))) = 0 Then Throw_Total_Footer(Colno) = 0
                            Throw_Total_Footer(Colno) = FormatNumberLength(Throw_Total_Footer(Colno) + SamtJun, 2)
                            Colno = Colno + 1
                        End If
                    End If
                    If MastList.Columns.Item(Colno).Text = "July Qty." Then
                        sitm(Colno) = FormatNumberLength(SqtyJul, 2)
                        If Len(Trim(Throw_Total_Footer(Colno))) = 0 Then Throw_Total_Footer(Colno) = 0
                        Throw_Total_Footer(Colno) = FormatNumberLength(Throw_Total_Footer(Colno) + SqtyJul, 2)
                        Colno = Colno + 1
                    End If
                    If ReportFilters.Item(13) = "Y" Then
                        If MastList.Columns.Item(Colno).Text = "July Amt." Then
                            sitm(Colno) = FormatNumberLength(SamtJul, 2)
                            If Len(Trim(Throw_Total_Footer(Colno))) = 0 Then Throw_Total_Footer(Colno) = 0
                            Throw_Total_Footer(Colno) = FormatNumberLength(Throw_Total_Footer(Colno) + SamtJul, 2)
                            Colno = Colno + 1
                        End If
                    End If
                    If MastList.Columns.Item(Colno).Text = "August Qty." Then
                        sitm(Colno) = FormatNumberLength(SqtyAug, 2)
                        If Len(Trim(Throw_Total_Footer(Colno))) = 0 Then Throw_Total_Footer(Colno) = 0
                        Throw_Total_Footer(Colno) = FormatNumberLength(Throw_Total_Footer(Colno) + SqtyAug, 2)
                        Colno = Colno + 1
                    End If
                    If ReportFilters.Item(13) = "Y" Then
                        If MastList.Columns.Item(Colno).Text = "August Amt." Then
                            sitm(Colno) = FormatNumberLength(SamtAug, 2)
                            If Len(Trim(Throw_Total_Footer(Colno))) = 0 Then Throw_Total_Footer(Colno) = 0
                            Throw_Total_Footer(Colno) = FormatNumberLength(Throw_Total_Footer(Colno) + SamtAug, 2)
                            Colno = Colno + 1
                        End If
                    End If
                    If MastList.Columns.Item(Colno).Text = "September Qty." Then
                        sitm(Colno) = FormatNumberLength(SqtySep, 2)
                        If Len(Trim(Throw_Total_Footer(Colno))) = 0 Then Throw_Total_Footer(Colno) = 0
                        Throw_Total_Footer(Colno) = FormatNumberLength(Throw_Total_Footer(Colno) + SqtySep, 2)
                        Colno = Colno + 1
                    End If
                    If ReportFilters.Item(13) = "Y" Then
                        If MastList.Columns.Item(Colno).Text = "September Amt." Then
                            sitm(Colno) = FormatNumberLength(SamtSep, 2)
                            If Len(Trim(Throw_Total_Footer(Colno))) = 0 Then Throw_Total_Footer(Colno) = 0
                            Throw_Total_Footer(Colno) = FormatNumberLength(Throw_Total_Footer(Colno) + SamtSep, 2)
                            Colno = Colno + 1
                        End If
                    End If
                    If MastList.Columns.Item(Colno).Text = "October Qty." Then
                        sitm(Colno) = FormatNumberLength(SqtyOct, 2)
                        If Len(Trim(Throw_Total_Footer(Colno))) = 0 Then Throw_Total_Footer(Colno) = 0
                        Throw_Total_Footer(Colno) = FormatNumberLength(Throw_Total_Footer(Colno) + SqtyOct, 2)
                        Colno = Colno + 1
                    End If
                    If ReportFilters.Item(13) = "Y" Then
                        If MastList.Columns.Item(Colno).Text = "October Amt." Then
                            sitm(Colno) = FormatNumberLength(SamtOct, 2)
                            If Len(Trim(Throw_Total_Footer(Colno))) = 0 Then Throw_Total_Footer(Colno) = 0
                            Throw_Total_Footer(Colno) = FormatNumberLength(Throw_Total_Footer(Colno) + SamtOct, 2)
                            Colno = Colno + 1
                        End If
                    End If
                    If MastList.Columns.Item(Colno).Text = "November Qty." Then
                        sitm(Colno) = FormatNumberLength(SqtyNov, 2)
                        If Len(Trim(Throw_Total_Footer(Colno))) = 0 Then Throw_Total_Footer(Colno) = 0
                        Throw_Total_Footer(Colno) = FormatNumberLength(Throw_Total_Footer(Colno) + SqtyNov, 2)
                        Colno = Colno + 1
                    End If
                    If ReportFilters.Item(13) = "Y" Then
                        If MastList.Columns.Item(Colno).Text = "November Amt." Then
                            sitm(Colno) = FormatNumberLength(SamtNov, 2)
                            If Len(Trim(Throw_Total_Footer(Colno))) = 0 Then Throw_Total_Footer(Colno) = 0
                            Throw_Total_Footer(Colno) = FormatNumberLength(Throw_Total_Footer(Colno) + SamtNov, 2)
                            Colno = Colno + 1
                        End If
                    End If
                    If MastList.Columns.Item(Colno).Text = "December Qty." Then
                        sitm(Colno) = FormatNumberLength(SqtyDec, 2)
                        If Len(Trim(Throw_Total_Footer(Colno))) = 0 Then Throw_Total_Footer(Colno) = 0
                        Throw_Total_Footer(Colno) = FormatNumberLength(Throw_Total_Footer(Colno) + SqtyDec, 2)
                        Colno = Colno + 1
                    End If
                    If ReportFilters.Item(13) = "Y" Then
                        If MastList.Columns.Item(Colno).Text = "December Amt." Then
                            sitm(Colno) = FormatNumberLength(SamtDec, 2)
                            If Len(Trim(Throw_Total_Footer(Colno))) = 0 Then Throw_Total_Footer(Colno) = 0
                            Throw_Total_Footer(Colno) = FormatNumberLength(Throw_Total_Footer(Colno) + SamtDec, 2)
                            Colno = Colno + 1
                        End If
                    End If
                    If MastList.Columns.Item(Colno).Text = "January Qty." Then
                        sitm(Colno) = FormatNumberLength(SqtyJan, 2)
                        If Len(Trim(Throw_Total_Footer(Colno))) = 0 Then Throw_Total_Footer(Colno) = 0
                        Throw_Total_Footer(Colno) = FormatNumberLength(Throw_Total_Footer(Colno) + SqtyJan, 2)
                        Colno = Colno + 1
                    End If
                    If ReportFilters.Item(13) = "Y" Then
                        If MastList.Columns.Item(Colno).Text = "January Amt." Then
                            sitm(Colno) = FormatNumberLength(SamtJan, 2)
                            If Len(Trim(Throw_Total_Footer(Colno))) = 0 Then Throw_Total_Footer(Colno) = 0
                            Throw_Total_Footer(Colno) = FormatNumberLength(Throw_Total_Footer(Colno) + SamtJan, 2)
                            Colno = Colno + 1
                        End If
                    End If
                    If MastList.Columns.Item(Colno).Text = "February Qty." Then
                        sitm(Colno) = FormatNumberLength(SqtyFeb, 2)
                        If Len(Trim(Throw_Total_Footer(Colno))) = 0 Then Throw_Total_Footer(Colno) = 0
                        Throw_Total_Footer(Colno) = FormatNumberLength(Throw_Total_Footer(Colno) + SqtyFeb, 2)
                        Colno = Colno + 1
                    End If
                    If ReportFilters.Item(13) = "Y" Then
                        If MastList.Columns.Item(Colno).Text = "February Amt." Then
                            sitm(Colno) = FormatNumberLength(SamtFeb, 2)
                            If Len(Trim(Throw_Total_Footer(Colno))) = 0 Then Throw_Total_Footer(Colno) = 0
                            Throw_Total_Footer(Colno) = FormatNumberLength(Throw_Total_Footer(Colno) + SamtFeb, 2)
                            Colno = Colno + 1
                        End If
                    End If
                    If MastList.Columns.Item(Colno).Text = "March Qty." Then
                        sitm(Colno) = FormatNumberLength(SqtyMar, 2)
                        If Len(Trim(Throw_Total_Footer(Colno))) = 0 Then Throw_Total_Footer(Colno) = 0
                        Throw_Total_Footer(Colno) = FormatNumberLength(Throw_Total_Footer(Colno) + SqtyMar, 2)
                        Colno = Colno + 1
                    End If
                    If ReportFilters.Item(13) = "Y" Then
                        If MastList.Columns.Item(Colno).Text = "March Amt." Then
                            sitm(Colno) = FormatNumberLength(SamtMar, 2)
                            If Len(Trim(Throw_Total_Footer(Colno))) = 0 Then Throw_Total_Footer(Colno) = 0
                            Throw_Total_Footer(Colno) = FormatNumberLength(Throw_Total_Footer(Colno) + SamtMar, 2)
                            Colno = Colno + 1
                        End If
                    End If
                Next

                ' The row totals add all twelve accumulators. Months outside the chosen range stay
                ' at zero because the main query's date filter gives them no rows.
                TSqtyApr = SqtyApr + SqtyMay + SqtyJun + SqtyJul + SqtyAug + SqtySep + SqtyOct + SqtyNov + SqtyDec + SqtyJan + SqtyFeb + SqtyMar
                TSamtApr = SamtApr + SamtMay + SamtJun + SamtJul + SamtAug + SamtSep + SamtOct + SamtNov + SamtDec + SamtJan + SamtFeb + SamtMar
                ''''''''''''Total panel''''''''''''''''
                sitm(Colno) = FormatNumberLength(TSqtyApr, 2)
                ' The total cells come right after the last month cell and use the same
                ' blank-as-zero footer accumulation as the month cells.
                If Len(Trim(Throw_Total_Footer(Colno))) = 0 Then Throw_Total_Footer(Colno) = 0
                Throw_Total_Footer(Colno) = FormatNumberLength(Throw_Total_Footer(Colno) + TSqtyApr, 2)
                Colno = Colno + 1
                ' The amount total is only produced when amounts are on, matching the optional
                ' "Total Amt" column.
                If ReportFilters.Item(13) = "Y" Then
                    sitm(Colno) = FormatNumberLength(TSamtApr, 2)
                    If Len(Trim(Throw_Total_Footer(Colno))) = 0 Then Throw_Total_Footer(Colno) = 0
                    Throw_Total_Footer(Colno) = FormatNumberLength(Throw_Total_Footer(Colno) + TSamtApr, 2)
                    Colno = Colno + 1
                End If


                ' A row is shown only when it has name or unit text and a positive total quantity.
                ' This drops the empty first flush and any account whose negated quantity sum is
                ' zero or below.
                If Len(Trim(sitm(0) & sitm(1))) > 0 And TSqtyApr > 0 Then


                    ' The whole cell array becomes the item's text, one entry per subitem, in the
                    ' same order as the columns.
                    itm = New ListViewItem(sitm)

                    ' The tag packs a fixed-order, semicolon-separated record: the
                    ' "partySaleTrans" marker, the account name, filter entries 3 to 13, and the
                    ' account code with a trailing semicolon.
                    itm.Tag = "partySaleTrans;" & mastername & ";" & ReportFilters.Item(3) & ";" & ReportFilters.Item(4) & ";" & ReportFilters.Item(5) & ";" & ReportFilters.Item(6) & ";" & ReportFilters.Item(7) & ";" & ReportFilters.Item(8) & ";" & ReportFilters.Item(9) & ";" & ReportFilters.Item(10) & ";" & ReportFilters.Item(11) & ";" & ReportFilters.Item(12) & ";" & ReportFilters.Item(13) & ";" & inmcode & ";"

                    MastList.Items.Add(itm)

                End If

                ' The name and unit are cleared here and set again from the current row after its
                ' detail sums are added. Each written row therefore shows the details of the
                ' account whose sums it holds.
                mastername = ""
                munit = ""
                aunit = ""
                sunit = ""

                ' Zeroing all accumulators starts the new account from nothing. Without this the
                ' previous account's months would be carried into the next row.
                SqtyApr = 0 : SqtyMay = 0 : SqtyJun = 0 : SqtyJul = 0 : SqtyAug = 0 : SqtySep = 0 : SqtyOct = 0 : SqtyNov = 0 : SqtyDec = 0 : SqtyJan = 0 : SqtyFeb = 0 : SqtyMar = 0
                SamtApr = 0 : SamtMay = 0 : SamtJun = 0 : SamtJul = 0 : SamtAug = 0 : SamtSep = 0 : SamtOct = 0 : SamtNov = 0 : SamtDec = 0 : SamtJan = 0 : SamtFeb = 0 : SamtMar = 0

                TSqtyApr = 0 : TSamtApr = 0

                ' The per-row working values are zeroed as well, although each detail row
                ' overwrites them before use.
                qty = 0 : libalqty = 0 : SubTotQtyValue = 0 : totalamount = 0 : amount = 0 : netamount = 0
            End If
            ''''''''''''detail panel'''''''''''''''''
            queryrec = "   select v80,sum(saleqty1) as saleqty,sum(saleReturnqty1) as saleReturnqty,sum(saleamt1) as saleamt,sum(saleReturnamt1) as saleReturnamt"
            ' The detail query sums one main row's account, MC code and month. The inner select
            ' gives one row per voucher (grouped by vchcode and v80), and the outer select adds
            ' those vouchers up per account, so at most one row comes back.
            queryrec = queryrec & "   from (select v80,"

            ' Each correlated subquery sums over all lines of the same voucher with one voucher
            ' type. In a type-3 voucher the type-9 subquery finds no lines and yields NULL, which
            ' is why each field is tested with IsDBNull below.
            queryrec = queryrec & "  (select sum(v145) from tran2 as t where t.vchcode=tran2.vchcode and vchtype=9 and trantype = 1  and v80=" & rssalemain.Fields("v80").Value & " and mastercode2 =" & rssalemain.Fields("mastercode2").Value & " and "
            If AppModel = "Acc_Model" Then

                ' Under Acc_Model the month comes from the unaliased first column of the main row;
                ' the other model uses the "month" alias.
                queryrec = queryrec & " month(dated)=" & rssalemain.Fields(0).Value & ""

            Else

                queryrec = queryrec & " month(dated)=" & rssalemain.Fields("month").Value & ""

            End If
            queryrec = queryrec & "  )as saleqty1 ,"


            ' Sums quantity column v145 over the voucher's type-3 lines, giving the return
            ' quantity.
            queryrec = queryrec & "  (select sum(v145) from tran2 as t where t.vchcode=tran2.vchcode and vchtype=3 and trantype = 1    and v80=" & rssalemain.Fields("v80").Value & " and mastercode2 =" & rssalemain.Fields("mastercode2").Value & "  and"
            If AppModel = "Acc_Model" Then

                queryrec = queryrec & " month(dated)=" & rssalemain.Fields(0).Value & ""

            Else

                queryrec = queryrec & " month(dated)=" & rssalemain.Fields("month").Value & ""

            End If
            queryrec = queryrec & "  )as saleReturnqty1 ,"


            ' Sums amount column v151 over the voucher's type-9 lines, giving the sale amount.
            queryrec = queryrec & "   (select sum(v151) from tran2 as t where t.vchcode=tran2.vchcode and vchtype=9 and trantype = 1    and v80=" & rssalemain.Fields("v80").Value & " and mastercode2 =" & rssalemain.Fields("mastercode2").Value & " and "
            If AppModel = "Acc_Model" Then

                queryrec = queryrec & " month(dated)=" & rssalemain.Fields(0).Value & ""

            Else

                queryrec = queryrec & " month(dated)=" & rssalemain.Fields("month").Value & ""

            End If
            queryrec = queryrec & "   )as saleamt1 ,"

            ' Sums amount column v151 over the voucher's type-3 lines, giving the return amount.
            queryrec = queryrec & "   (select sum(v151) from tran2 as t where t.vchcode=tran2.vchcode and vchtype=3 and trantype = 1    and v80=" & rssalemain.Fields("v80").Value & " and mastercode2 =" & rssalemain.Fields("mastercode2").Value & " and "
            If AppModel = "Acc_Model" Then

                queryrec = queryrec & " month(dated)=" & rssalemain.Fields(0).Value & ""

            Else

                queryrec = queryrec & " month(dated)=" & rssalemain.Fields("month").Value & ""

            End If
            queryrec = queryrec & " )as saleReturnamt1"
            ' The outer restriction applies the same date filter and account/MC/month match as the
            ' main row, so only vouchers from this combination are counted.
            queryrec = queryrec & "   from tran2 where trantype=1 and vchtype in (9,3) and v80=" & rssalemain.Fields("v80").Value & "  and " & wheretype & " and mastercode2 =" & rssalemain.Fields("mastercode2").Value & "  and"

            If AppModel = "Acc_Model" Then

                queryrec = queryrec & " month(dated)=" & rssalemain.Fields(0).Value & ""

            Else

                queryrec = queryrec & " month(dated)=" & rssalemain.Fields("month").Value & ""

            End If
            ' Grouping by voucher makes each voucher's subquery sums appear once, so the outer SUM
            ' adds one value per voucher rather than one per line.
            queryrec = queryrec & "  group by vchcode,v80) as v "

            queryrec = queryrec & "   group by v80"

            rssaledetail = New ADODB.Recordset
            ' A new recordset is fetched for every main row, so the number of detail queries
            ' equals the number of main rows.
            rssaledetail = QueryExecutor.RunSqlQueryReturn(queryrec, 1)

            While rssaledetail.EOF <> True

                ' The four inputs are zeroed before each read so a NULL field counts as 0 instead
                ' of keeping the previous row's value.
                qty = 0 : libalqty = 0 : totalamount = 0 : amount = 0
                If IsDBNull(rssaledetail.Fields("saleqty").Value) = False Then qty = rssaledetail.Fields("saleqty").Value
                If IsDBNull(rssaledetail.Fields("saleReturnqty").Value) = False Then libalqty = rssaledetail.Fields("saleReturnqty").Value
                ' Return quantity is added, not subtracted. Quantities rely on the sign stored in
                ' v145, and the sum is negated when it is added into a month. For example, sales
                ' -10 and returns 2 give -8, which adds 8.
                SubTotQtyValue = qty + libalqty

                If IsDBNull(rssaledetail.Fields("saleamt").Value) = False Then totalamount = rssaledetail.Fields("saleamt").Value
                If IsDBNull(rssaledetail.Fields("saleReturnamt").Value) = False Then amount = rssaledetail.Fields("saleReturnamt").Value
                ' Amounts are netted explicitly: with a sale amount of 500 and a return amount of
                ' 50, the month gains 450.
                netamount = totalamount - amount
                ' The month number, 1 to 12, picks the accumulator. A month value outside 1 to 12
                ' matches no branch and its sums are dropped.
                If AppModel = "Acc_Model" Then
                    ' Several main rows of the same account (different MC codes, units, or the
                    ' same month) add into the same accumulators, so each month cell totals across
                    ' them.
                    If rssalemain.Fields(0).Value = 4 Then

                        SqtyApr = SqtyApr + (SubTotQtyValue * -1)
                        SamtApr = SamtApr + netamount
                    ElseIf rssalemain.Fields(0).Value = 5 Then

                        SqtyMay = SqtyMay + (SubTotQtyValue * -1)
                        SamtMay = SamtMay + netamount
                    ElseIf rssalemain.Fields(0).Value = 6 Then

                        SqtyJun = SqtyJun + (SubTotQtyValue * -1)
                        SamtJun = SamtJun + netamount
                    ElseIf rssalemain.Fields(0).Value = 7 Then

                        SqtyJul = SqtyJul + (SubTotQtyValue * -1)
                        SamtJul = SamtJul + netamount
                    ElseIf rssalemain.Fields(0).Value = 8 Then

                        SqtyAug = SqtyAug + (SubTotQtyValue * -1)
                        SamtAug = SamtAug + netamount
                    ElseIf rssalemain.Fields(0).Value = 9 Then

                        SqtySep = SqtySep + (SubTotQtyValue * -1)
                        SamtSep = SamtSep + netamount
                    ElseIf rssalemain.Fields(0).Value = 10 Then

                        SqtyOct = SqtyOct + (SubTotQtyValue * -1)
                        SamtOct = SamtOct + netamount
                    ElseIf rssalemain.Fields(0).Value = 11 Then

                        SqtyNov = SqtyNov + (SubTotQtyValue * -1)
                        SamtNov = SamtNov + netamount
                    ElseIf rssalemain.Fields(0).Value = 12 Then

                        SqtyDec = SqtyDec + (SubTotQtyValue * -1)

                        SamtDec = SamtDec + netamount

                    ElseIf rssalemain.Fields(0).Value = 1 Then

                        SqtyJan = SqtyJan + (SubTotQtyValue * -1)

                        SamtJan = SamtJan + netamount

                    ElseIf rssalemain.Fields(0).Value = 2 Then

                        SqtyFeb = SqtyFeb + (SubTotQtyValue * -1)

                        SamtFeb = SamtFeb + netamount

                    ElseIf rssalemain.Fields(0).Value = 3 Then

                        SqtyMar = SqtyMar + (SubTotQtyValue * -1)

                        SamtMar = SamtMar + netamount

                    End If
                Else
                    ' The same month dispatch for the non-Acc_Model case, reading the aliased
                    ' "month" field.
                    If rssalemain.Fields("month").Value = 4 Then

                        SqtyApr = SqtyApr + (SubTotQtyValue * -1)
                        SamtApr = SamtApr + netamount
                    ElseIf rssalemain.Fields("month").Value = 5 Then

                        SqtyMay = SqtyMay + (SubTotQtyValue * -1)
                        SamtMay = SamtMay + netamount
                    ElseIf rssalemain.Fields("month").Value = 6 Then

                        SqtyJun = SqtyJun + (SubTotQtyValue * -1)
                        SamtJun = SamtJun + netamount
                    ElseIf rssalemain.Fields("month").Value = 7 Then

                        SqtyJul = SqtyJul + (SubTotQtyValue * -1)
                        SamtJul = SamtJul + netamount
                    ElseIf rssalemain.Fields("month").Value = 8 Then

                        SqtyAug = SqtyAug + (SubTotQtyValue * -1)
                        SamtAug = SamtAug + netamount
                    ElseIf rssalemain.Fields("month").Value = 9 Then

                        SqtySep = SqtySep + (SubTotQtyValue * -1)
                        SamtSep = SamtSep + netamount
                    ElseIf rssalemain.Fields("month").Value = 10 Then

                        SqtyOct = SqtyOct + (SubTotQtyValue * -1)
                        SamtOct = SamtOct + netamount
                    ElseIf rssalemain.Fields("month").Value = 11 Then

                        SqtyNov = SqtyNov + (SubTotQtyValue * -1)
                        SamtNov = SamtNov + netamount
                    ElseIf rssalemain.Fields("month").Value = 12 Then

                        SqtyDec = SqtyDec + (SubTotQtyValue * -1)

                        SamtDec = SamtDec + netamount

                    ElseIf rssalemain.Fields("month").Value = 1 Then

                        SqtyJan = SqtyJan + (SubTotQtyValue * -1)

                        SamtJan = SamtJan + netamount

                    ElseIf rssalemain.Fields("month").Value = 2 Then

                        SqtyFeb = SqtyFeb + (SubTotQtyValue * -1)

                        SamtFeb = SamtFeb + netamount

                    ElseIf rssalemain.Fields("month").Value = 3 Then

                        SqtyMar = SqtyMar + (SubTotQtyValue * -1)

                        SamtMar = SamtMar + netamount

                    End If


                End If

                ' Normally this loop runs once, because the outer GROUP BY v80 leaves at most one
                ' row.
                rssaledetail.MoveNext()
            End While
            ' These values are recorded after the flush check and after the sums are added. For
            ' rows A-Apr, A-May, B-Apr, the third row flushes A with April plus May, and B's
            ' details are stored for the final flush.
            If IsDBNull(rssalemain.Fields("v80").Value) = False Then oldirow = rssalemain.Fields("v80").Value
            If IsDBNull(rssalemain.Fields("v80").Value) = False Then inmcode = rssalemain.Fields("v80").Value
            If IsDBNull(rssalemain.Fields("iname").Value) = False Then mastername = rssalemain.Fields("iname").Value
            ' Each row of the account overwrites the unit name, so the written row shows the unit
            ' from that account's last main row.
            If ReportFilters.Item(12) = "Main" Then
                If IsDBNull(rssalemain.Fields("munit").Value) = False Then munit = rssalemain.Fields("munit").Value
            End If
            If ReportFilters.Item(12) = "Alternate" Then
                If IsDBNull(rssalemain.Fields("aunit").Value) = False Then aunit = rssalemain.Fields("aunit").Value
            End If
            If ReportFilters.Item(12) = "Sub" Then
                If IsDBNull(rssalemain.Fields("sunit").Value) = False Then sunit = rssalemain.Fields("sunit").Value
            End If
            ' Advancing here, after the account details are read, keeps the fields above tied to
            ' the row whose sums were just added.
            rssalemain.MoveNext()

        End While

        ' The last account is never flushed inside the loop because no later code change follows
        ' it. oldirow stays 0 only if no row with a non-null account code was read, in which case
        ' nothing is added.
        If oldirow <> 0 Then
            sitm(0) = "" : sitm(1) = "" : sitm(2) = "" : sitm(3) = "" : sitm(4) = "" : sitm(5) = "" : sitm(6) = "" : sitm(7) = "" : sitm(8) = "" : sitm(9) = "" : sitm(10) = "" : sitm(11) = "" : sitm(12) = "" : sitm(13) = "" : sitm(14) = "" : sitm(15) = "" : sitm(16) = "" : sitm(17) = "" : sitm(18) = "" : sitm(19) = "" : sitm(20) = ""

            ' The final row is built with the same column walk as inside the loop, so the rules
            ' there on caption matching, the Total Qty stop and footer accumulation apply here
            ' too.
            Colno = 0
            sitm(Colno) = mastername
            Colno = Colno + 1

            If ReportFilters.Item(12) = "Main" Then
                sitm(Colno) = munit
                Colno = Colno + 1
            ElseIf ReportFilters.Item(12) = "Alternate" Then
                sitm(Colno) = aunit
                Colno = Colno + 1
            ElseIf ReportFilters.Item(12) = "Sub" Then
                sitm(Colno) = sunit
                Colno = Colno + 1
            End If

            For numm As Integer = 0 To UBound(MakeCaptionMonth)

                If MastList.Columns.Item(Colno).Text = "April Qty." Then
                    sitm(Colno) = FormatNumberLength(SqtyApr, 2)
                    If Len(Trim(Throw_Total_Footer(Colno))) = 0 Then Throw_Total_Footer(Colno) = 0
                    Throw_Total_Footer(Colno) = FormatNumberLength(Throw_Total_Footer(Colno) + SqtyApr, 2)
                    Colno = Colno + 1
                End If
                If ReportFilters.Item(13) = "Y" Then
                    If MastList.Columns.Item(Colno).Text = "April Amt." Then
                        sitm(Colno) = FormatNumberLength(SamtApr, 2)
                        If Len(Trim(Throw_Total_Footer(Colno))) = 0 Then Throw_Total_Footer(Colno) = 0
                        Throw_Total_Footer(Colno) = FormatNumberLength(Throw_Total_Footer(Colno) + SamtApr, 2)
                        Colno = Colno + 1
                    End If
                End If
                If MastList.Columns.Item(Colno).Text = "May Qty." Then
                    sitm(Colno) = FormatNumberLength(SqtyMay, 2)
                    If Len(Trim(Throw_Total_Footer(Colno))) = 0 Then Throw_Total_Footer(Colno) = 0
                    Throw_Total_Footer(Colno) = FormatNumberLength(Throw_Total_Footer(Colno) + SqtyMay, 2)
                    Colno = Colno + 1
                End If
                If ReportFilters.Item(13) = "Y" Then
                    If MastList.Columns.Item(Colno).Text = "May Amt." Then
                        sitm(Colno) = FormatNumberLength(SamtMay, 2)
                        If Len(Trim(Throw_Total_Footer(Colno))) = 0 Then Throw_Total_Footer(Colno) = 0
                        Throw_Total_Footer(Colno) = FormatNumberLength(Throw_Total_Footer(Colno) + SamtMay, 2)
                        Colno = Colno + 1
                    End If
                End If
                If MastList.Columns.Item(Colno).Text = "June Qty." Then
                    sitm(Colno) = FormatNumberLength(SqtyJun, 2)
                    If Len(Trim(Throw_Total_Footer(Colno))) = 0 Then Throw_Total_Footer(Colno) = 0
                    Throw_Total_Footer(Colno) = FormatNumberLength(Throw_Total_Footer(Colno) + SqtyJun, 2)
                    Colno = Colno + 1
                End If
                If ReportFilters.Item(13) = "Y" Then
                    If MastList.Columns.Item(Colno).Text = "June Amt." Then
                        sitm(Colno) = FormatNumberLength(SamtJun, 2)
                        If Len(Trim(Throw_Total_Footer(Colno))) = 0 Then Throw_Total_Footer(Colno) = 0
                        Throw_Total_Footer(Colno) = FormatNumberLength(Throw_Total_Footer(Colno) + SamtJun, 2)
                        Colno = Colno + 1
                    End If
                End If
                If MastList.Columns.Item(Colno).Text = "July Qty." Then
                    sitm(Colno) = FormatNumberLength(SqtyJul, 2)
                    If Len(Trim(Throw_Total_Footer(Colno))) = 0 Then Throw_Total_Footer(Colno) = 0
                    Throw_Total_Footer(Colno) = FormatNumberLength(Throw_Total_Footer(Colno) + SqtyJul, 2)
                    Colno = Colno + 1
                End If
                If ReportFilters.Item(13) = "Y" Then
                    If MastList.Columns.Item(Colno).Text = "July Amt." Then
                        sitm(Colno) = FormatNumberLength(SamtJul, 2)
                        If Len(Trim(Throw_Total_Footer(Colno))) = 0 Then Throw_Total_Footer(Colno) = 0
                        Throw_Total_Footer(Colno) = FormatNumberLength(Throw_Total_Footer(Colno) + SamtJul, 2)
                        Colno = Colno + 1
                    End If
                End If
                If MastList.Columns.Item(Colno).Text = "August Qty." Then
                    sitm(Colno) = FormatNumberLength(SqtyAug, 2)
                    If Len(Trim(Throw_Total_Footer(Colno))) = 0 Then Throw_Total_Footer(Colno) = 0
                    Throw_Total_Footer(Colno) = FormatNumberLength(Throw_Total_Footer(Colno) + SqtyAug, 2)
                    Colno = Colno + 1
                End If
                If ReportFilters.Item(13) = "Y" Then
                    If MastList.Columns.Item(Colno).Text = "August Amt." Then
                        sitm(Colno) = FormatNumberLength(SamtAug, 2)
                        If Len(Trim(Throw_Total_Footer(Colno))) = 0 Then Throw_Total_Footer(Colno) = 0
                        Throw_Total_Footer(Colno) = FormatNumberLength(Throw_Total_Footer(Colno) + SamtAug, 2)
                        Colno = Colno + 1
                    End If
                End If
                If MastList.Columns.Item(Colno).Text = "September Qty." Then
                    sitm(Colno) = FormatNumberLength(SqtySep, 2)
                    If Len(Trim(Throw_Total_Footer(Colno))) = 0 Then Throw_Total_Footer(Colno) = 0
                    Throw_Total_Footer(Colno) = FormatNumberLength(Throw_Total_Footer(Colno) + SqtySep, 2)
                    Colno = Colno + 1
                End If
                If ReportFilters.Item(13) = "Y" Then
                    If MastList.Columns.Item(Colno).Text = "September Amt." Then
                        sitm(Colno) = FormatNumberLength(SamtSep, 2)
                        If Len(Trim(Throw_Total_Footer(Colno))) = 0 Then Throw_Total_Footer(Colno) = 0
                        Throw_Total_Footer(Colno) = FormatNumberLength(Throw_Total_Footer(Colno) + SamtSep, 2)
                        Colno = Colno + 1
                    End If
                End If
                If MastList.Columns.Item(Colno).Text = "October Qty." Then
                    sitm(Colno) = FormatNumberLength(SqtyOct, 2)
                    If Len(Trim(Throw_Total_Footer(Colno))) = 0 Then Throw_Total_Footer(Colno) = 0
                    Throw_Total_Footer(Colno) = FormatNumberLength(Throw_Total_Footer(Colno) + SqtyOct, 2)
                    Colno = Colno + 1
                End If
                If ReportFilters.Item(13) = "Y" Then
                    If MastList.Columns.Item(Colno).Text = "October Amt." Then
                        sitm(Colno) = FormatNumberLength(SamtOct, 2)
                        If Len(Trim(Throw_Total_Footer(Colno))) = 0 Then Throw_Total_Footer(Colno) = 0
                        Throw_Total_Footer(Colno) = FormatNumberLength(Throw_Total_Footer(Colno) + SamtOct, 2)
                        Colno = Colno + 1
                    End If
                End If
                If MastList.Columns.Item(Colno).Text = "November Qty." Then
                    sitm(Colno) = FormatNumberLength(SqtyNov, 2)
                    If Len(Trim(Throw_Total_Footer(Colno))) = 0 Then Throw_Total_Footer(Colno) = 0
                    Throw_Total_Footer(Colno) = FormatNumberLength(Throw_Total_Footer(Colno) + SqtyNov, 2)
                    Colno = Colno + 1
                End If
                If ReportFilters.Item(13) = "Y" Then
                    If MastList.Columns.Item(Colno).Text = "November Amt." Then
                        sitm(Colno) = FormatNumberLength(SamtNov, 2)
                        If Len(Trim(Throw_Total_Footer(Colno))) = 0 Then Throw_Total_Footer(Colno) = 0
                        Throw_Total_Footer(Colno) = FormatNumberLength(Throw_Total_Footer(Colno) + SamtNov, 2)
                        Colno = Colno + 1
                    End If
                End If
                If MastList.Columns.Item(Colno).Text = "December Qty." Then
                    sitm(Colno) = FormatNumberLength(SqtyDec, 2)
                    If Len(Trim(Throw_Total_Footer(Colno))) = 0 Then Throw_Total_Footer(Colno) = 0
                    Throw_Total_Footer(Colno) = FormatNumberLength(Throw_Total_Footer(Colno) + SqtyDec, 2)
                    Colno = Colno + 1
                End If
                If ReportFilters.Item(13) = "Y" Then
                    If MastList.Columns.Item(Colno).Text = "December Amt." Then
                        sitm(Colno) = FormatNumberLength(SamtDec, 2)
                        If Len(Trim(Throw_Total_Footer(Colno))) = 0 Then Throw_Total_Footer(Colno) = 0
                        Throw_Total_Footer(Colno) = FormatNumberLength(Throw_Total_Footer(Colno) + SamtDec, 2)
                        Colno = Colno + 1
                    End If
                End If
                If MastList.Columns.Item(Colno).Text = "January Qty." Then
                    sitm(Colno) = FormatNumberLength(SqtyJan, 2)
                    If Len(Trim(Throw_Total_Footer(Colno))) = 0 Then Throw_Total_Footer(Colno) = 0
                    Throw_Total_Footer(Colno) = FormatNumberLength(Throw_Total_Footer(Colno) + SqtyJan, 2)
                    Colno = Colno + 1
                End If
                If ReportFilters.Item(13) = "Y" Then
                    If MastList.Columns.Item(Colno).Text = "January Amt." Then
                        sitm(Colno) = FormatNumberLength(SamtJan, 2)
                        If Len(Trim(Throw_Total_Footer(Colno))) = 0 Then Throw_Total_Footer(Colno) = 0
                        Throw_Total_Footer(Colno) = FormatNumberLength(Throw_Total_Footer(Colno) + SamtJan, 2)
                        Colno = Colno + 1
                    End If
                End If
                If MastList.Columns.Item(Colno).Text = "February Qty." Then
                    sitm(Colno) = FormatNumberLength(SqtyFeb, 2)
                    If Len(Trim(Throw_Total_Footer(Colno))) = 0 Then Throw_Total_Footer(Colno) = 0
                    Throw_Total_Footer(Colno) = FormatNumberLength(Throw_Total_Footer(Colno) + SqtyFeb, 2)
                    Colno = Colno + 1
                End If
                If ReportFilters.Item(13) = "Y" Then
                    If MastList.Columns.Item(Colno).Text = "February Amt." Then
                        sitm(Colno) = FormatNumberLength(SamtFeb, 2)
                        If Len(Trim(Throw_Total_Footer(Colno))) = 0 Then Throw_Total_Footer(Colno) = 0
                        Throw_Total_Footer(Colno) = FormatNumberLength(Throw_Total_Footer(Colno) + SamtFeb, 2)
                        Colno = Colno + 1
                    End If
                End If
                If MastList.Columns.Item(Colno).Text = "March Qty." Then
                    sitm(Colno) = FormatNumberLength(SqtyMar, 2)
                    If Len(Trim(Throw_Total_Footer(Colno))) = 0 Then Throw_Total_Footer(Colno) = 0
                    Throw_Total_Footer(Colno) = FormatNumberLength(Throw_Total_Footer(Colno) + SqtyMar, 2)
                    Colno = Colno + 1
                End If
                If ReportFilters.Item(13) = "Y" Then
                    If MastList.Columns.Item(Colno).Text = "March Amt." Then
                        sitm(Colno) = FormatNumberLength(SamtMar, 2)
                        If Len(Trim(Throw_Total_Footer(Colno))) = 0 Then Throw_Total_Footer(Colno) = 0
                        Throw_Total_Footer(Colno) = FormatNumberLength(Throw_Total_Footer(Colno) + SamtMar, 2)
                        Colno = Colno + 1
                    End If
                End If
            Next

            ' The final account's whole-period totals, computed from its accumulators in the same
            ' way as for earlier rows.
            TSqtyApr = SqtyApr + SqtyMay + SqtyJun + SqtyJul + SqtyAug + SqtySep + SqtyOct + SqtyNov + SqtyDec + SqtyJan + SqtyFeb + SqtyMar
            TSamtApr = SamtApr + SamtMay + SamtJun + SamtJul + SamtAug + SamtSep + SamtOct + SamtNov + SamtDec + SamtJan + SamtFeb + SamtMar
            ''''''''''''Total panel''''''''''''''''
            sitm(Colno) = FormatNumberLength(TSqtyApr, 2)
            ' The last row's totals also go into the footer, completing the column totals.
            If Len(Trim(Throw_Total_Footer(Colno))) = 0 Then Throw_Total_Footer(Colno) = 0
            Throw_Total_Footer(Colno) = FormatNumberLength(Throw_Total_Footer(Colno) + TSqtyApr, 2)
            Colno = Colno + 1
            If ReportFilters.Item(13) = "Y" Then
                sitm(Colno) = FormatNumberLength(TSamtApr, 2)
                If Len(Trim(Throw_Total_Footer(Colno))) = 0 Then Throw_Total_Footer(Colno) = 0
                Throw_Total_Footer(Colno) = FormatNumberLength(Throw_Total_Footer(Colno) + TSamtApr, 2)
                Colno = Colno + 1
            End If

            ' Runs on the finished cell array of the last account, before that row is turned into
            ' a list item.
            Call setFooter(MastList, sitm, 0, 1, 1, 1, 0)

            itm = New ListViewItem(sitm)

            ' Same tag layout as the rows written inside the loop, carrying the last account's
            ' name and code.
            itm.Tag = "partySaleTrans;" & mastername & ";" & ReportFilters.Item(3) & ";" & ReportFilters.Item(4) & ";" & ReportFilters.Item(5) & ";" & ReportFilters.Item(6) & ";" & ReportFilters.Item(7) & ";" & ReportFilters.Item(8) & ";" & ReportFilters.Item(9) & ";" & ReportFilters.Item(10) & ";" & ReportFilters.Item(11) & ";" & ReportFilters.Item(12) & ";" & ReportFilters.Item(13) & ";" & inmcode & ";"

            MastList.Items.Add(itm)
        End If

        ' Ends the batch update begun before the loop, so the list redraws once with every row
        ' added.
        MastList.EndUpdate()

        ' Both flags end True after a full build, as they do after the early return at the top.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        ' Lets pending UI messages run so the hidden progress bar and the filled list are painted
        ' before control returns.
        Application.DoEvents()
    End Sub

End Class
