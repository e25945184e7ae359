' Builds a twelve-month sales grid for the parties of one account group and writes it into a
' ListView. Each party gets one row, and each month gets one column, or a quantity and amount
' pair. The method first lays out the month columns, starting from the month of Comp_BooksFrom. It
' then reads the parties of the chosen group, runs one grouped query per party that sums quantity
' and amount by month, and files each returned month into its slot. Each shown cell is also added
' into the caller's Throw_Total_Footer array at its column index, so that array ends up holding
' column totals. A call made with the refresh box ticked, after ReportReload is already True, only
' raises the shared abort flag and builds nothing.
Imports ADODB

Partial Public Class MixReport
    ''' <summary>
    ''' ReportFilters is read by position. Entry 0 is the account group name. Entry 1 is "N" or
    ''' another value for the MC filter, and entry 2 is the MC name. Entry 3 is "Y" to list parties
    ''' with no sales as well. Entry 4 is "Y" to show a quantity column beside each amount. The
    ''' labels, list, footer array and both flags are passed ByRef, so the caller sees the built
    ''' grid, the headings, the running footer totals and the updated ReportReload after the call.
    ''' </summary>
    Public Sub LoadonclickPartywiseGrpMonthSaleAnalysis(ByRef LableHading As Windows.Forms.Label, ByRef PrgressBar As Windows.Forms.ProgressBar, ByRef MastList As Windows.Forms.ListView, ByRef ReportFilters As ArrayList _
, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Windows.Forms.Label, ByRef Lbl_Header3 As Windows.Forms.Label, ByRef Lbl_Header4 As Windows.Forms.Label, ByRef Lbl_Header5 As Windows.Forms.Label, ByRef Lbl_Footer1 As Windows.Forms.Label, ByRef Lbl_Footer2 As Windows.Forms.Label, ByRef Lbl_Footer3 As Windows.Forms.Label, ByRef Lbl_Footer4 As Windows.Forms.Label, ByRef SelectedMaster() As String, ByRef RefreshReport As Windows.Forms.CheckBox, ByRef ReportReload As Boolean)
        ' Format(x, 2) in this report shows x with two decimals.
        Dim Format As Func(Of Double, Double, String) = AddressOf FormatAmount
        ' This only decides whether the month expression in the SELECT gets the alias m. The
        ' result is read by position either way, so both database models share the same reading
        ' code below.
        Dim gReportTechStr As String = DatabaseHandles.ActiveModel
        ' Counts the parties already started and is used only to drive the progress bar.
        Dim reportCounter As Long

        ' The build branch sets ReportReload to True and this method never sets it back to False.
        ' So once a grid has been built, every later call with the refresh box ticked lands here.
        ' This branch raises the flags and hides the bar, and leaves the list exactly as it was.
        If (RefreshReport.Checked = True And ReportReload = True) Then
            tmpentercnt = True
            ' The party loop below reads this flag before each party and leaves as soon as it is
            ' True.
            reportAbort = True
            PrgressBar.Visible = False
            ' Processes pending window messages so the hidden progress bar repaints before control
            ' returns.
            System.Windows.Forms.Application.DoEvents()
        Else
            ' Records that a build has begun. With the refresh box ticked, the next call takes the
            ' abort branch above instead of rebuilding.
            ReportReload = True

            LableHading.Text = "Party wise Sale Analysis"

            ' Items and columns are both cleared because the column set depends on
            ' ReportFilters(4). A quantity-mode grid has 27 columns (name, 24 month columns, 2
            ' totals) and an amount-only grid has 14 (name, 12 months, 1 total). Columns from an
            ' earlier run must not linger.
            MastList.Items.Clear()
            Dim a As System.Windows.Forms.ListViewItem
            MastList.Columns.Clear()
            MastList.Refresh()

            ' Runs before any column is added. It receives the footer array by reference, and this
            ' method later adds each shown cell into that same array by column index.
            LoadLableHeading(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

            ' Both arrays have 13 slots (0 to 12), but only 0 to 11 are filled. totalmonth holds
            ' the short month labels for the headers, and totalmonthno holds the matching month
            ' numbers used to place query rows into slots.
            Dim totalmonth(12) As Object
            Dim totalmonthno(12) As Object

            ' The month of this date orders the twelve slots, and the queries keep to the twelve
            ' months from it.
            Dim aDatefrom As Date = Comp_BooksFrom

            ' Despite its name, this holds the SQL text that lists the parties of the group, not a
            ' group code.
            Dim _groupcode As String
            ' TotalQ and TotalA are per-party signed sums of quantity and amount over all twelve
            ' month slots. They are built up while the query rows are read.
            Dim TotalQ As Double
            Dim TotalA As Double
            ' MFnQ and MFnA hold the quantity and amount for the n-th month counted from
            ' aDatefrom. MF1 is the books-start month and MF12 is the eleventh month after it.
            ' They are set by plain assignment, not summed, because the grouped query returns at
            ' most one row per month number.
            Dim MF1Q As Double
            Dim MF1A As Double
            Dim MF2Q As Double
            Dim MF2A As Double
            Dim MF3Q As Double
            Dim MF3A As Double
            Dim MF4Q As Double
            Dim MF4A As Double
            Dim MF5Q As Double
            Dim MF5A As Double
            Dim MF6Q As Double
            Dim MF6A As Double
            Dim MF7Q As Double
            Dim MF7A As Double
            Dim MF8Q As Double
            Dim MF8A As Double
            Dim MF9Q As Double
            Dim MF9A As Double
            Dim MF10Q As Double
            Dim MF10A As Double
            Dim MF11Q As Double
            Dim MF11A As Double
            Dim MF12Q As Double
            Dim MF12A As Double
            Dim TAUT As Long
            Dim rs As ADODB.Recordset

            ' Worked example: if aDatefrom falls in month 4, i = 0 gives month 4, i = 8 gives
            ' month 12 and i = 9 wraps to month 1. So totalmonthno runs 4, 5, ..., 12, 1, 2, 3,
            ' and the first header uses the label for month 4.
            For i As Integer = 0 To 11
                ' MonthName gives the full month name in the current culture. Mid keeps its first
                ' three characters for the short column header.
                totalmonth(i) = Mid(MonthName(Month(DateAdd(DateInterval.Month, i, aDatefrom))), 1, 3)
                ' These numbers are compared against the month value of each query row, so they
                ' must follow the same order as the labels above.
                totalmonthno(i) = Month(DateAdd(DateInterval.Month, i, aDatefrom))
            Next


            ' Column 0 holds the party name. Every later column index equals the Arr index and the
            ' Throw_Total_Footer index that feed it.
            MastList.Columns.Add("Account Group Name", 180, HorizontalAlignment.Left)


            ' First month slot. In quantity mode each month takes two columns, quantity then
            ' amount, so month k (counting from 1) sits at columns 2k-1 and 2k. In amount-only
            ' mode it sits at column k. Only the quantity column carries the month label; the
            ' amount beside it is headed just Amt.
            If ReportFilters(4) = "Y" Then
                MastList.Columns.Add(totalmonth(0) & " Qty.", 70, HorizontalAlignment.Right)
                MastList.Columns.Add("Amt.", 70, HorizontalAlignment.Right)
            Else
                MastList.Columns.Add(totalmonth(0) & " Amt.", 70, HorizontalAlignment.Right)
            End If

            ' Second month slot: columns 3 and 4 in quantity mode, column 2 otherwise.
            If ReportFilters(4) = "Y" Then
                MastList.Columns.Add(totalmonth(1) & " Qty.", 70, HorizontalAlignment.Right)
                MastList.Columns.Add("Amt.", 70, HorizontalAlignment.Right)
            Else
                MastList.Columns.Add(totalmonth(1) & " Amt.", 70, HorizontalAlignment.Right)
            End If

            ' Third month slot: columns 5 and 6 in quantity mode, column 3 otherwise.
            If ReportFilters(4) = "Y" Then
                MastList.Columns.Add(totalmonth(2) & " Qty.", 70, HorizontalAlignment.Right)
                MastList.Columns.Add("Amt.", 70, HorizontalAlignment.Right)
            Else
                MastList.Columns.Add(totalmonth(2) & " Amt.", 70, HorizontalAlignment.Right)
            End If

            ' Fourth month slot: columns 7 and 8 in quantity mode, column 4 otherwise.
            If ReportFilters(4) = "Y" Then
                MastList.Columns.Add(totalmonth(3) & " Qty.", 70, HorizontalAlignment.Right)
                MastList.Columns.Add("Amt.", 70, HorizontalAlignment.Right)
            Else
                MastList.Columns.Add(totalmonth(3) & " Amt.", 70, HorizontalAlignment.Right)
            End If


            ' Fifth month slot: columns 9 and 10 in quantity mode, column 5 otherwise.
            If ReportFilters(4) = "Y" Then
                MastList.Columns.Add(totalmonth(4) & " Qty.", 70, HorizontalAlignment.Right)
                MastList.Columns.Add("Amt.", 70, HorizontalAlignment.Right)
            Else
                MastList.Columns.Add(totalmonth(4) & " Amt.", 70, HorizontalAlignment.Right)
            End If

            ' Sixth month slot: columns 11 and 12 in quantity mode, column 6 otherwise.
            If ReportFilters(4) = "Y" Then
                MastList.Columns.Add(totalmonth(5) & " Qty.", 70, HorizontalAlignment.Right)
                MastList.Columns.Add("Amt.", 70, HorizontalAlignment.Right)
            Else
                MastList.Columns.Add(totalmonth(5) & " Amt.", 70, HorizontalAlignment.Right)
            End If

            ' Seventh month slot: columns 13 and 14 in quantity mode, column 7 otherwise.
            If ReportFilters(4) = "Y" Then
                MastList.Columns.Add(totalmonth(6) & " Qty.", 70, HorizontalAlignment.Right)
                MastList.Columns.Add("Amt.", 70, HorizontalAlignment.Right)
            Else
                MastList.Columns.Add(totalmonth(6) & " Amt.", 70, HorizontalAlignment.Right)
            End If


            ' Eighth month slot: columns 15 and 16 in quantity mode, column 8 otherwise.
            If ReportFilters(4) = "Y" Then
                MastList.Columns.Add(totalmonth(7) & " Qty.", 70, HorizontalAlignment.Right)
                MastList.Columns.Add("Amt.", 70, HorizontalAlignment.Right)
            Else
                MastList.Columns.Add(totalmonth(7) & " Amt.", 70, HorizontalAlignment.Right)
            End If

            ' Ninth month slot: columns 17 and 18 in quantity mode, column 9 otherwise.
            If ReportFilters(4) = "Y" Then
                MastList.Columns.Add(totalmonth(8) & " Qty.", 70, HorizontalAlignment.Right)
                MastList.Columns.Add("Amt.", 70, HorizontalAlignment.Right)
            Else
                MastList.Columns.Add(totalmonth(8) & " Amt.", 70, HorizontalAlignment.Right)
            End If

            ' Tenth month slot: columns 19 and 20 in quantity mode, column 10 otherwise.
            If ReportFilters(4) = "Y" Then
                MastList.Columns.Add(totalmonth(9) & " Qty.", 70, HorizontalAlignment.Right)
                MastList.Columns.Add("Amt.", 70, HorizontalAlignment.Right)
            Else
                MastList.Columns.Add(totalmonth(9) & " Amt.", 70, HorizontalAlignment.Right)
            End If


            ' Eleventh month slot: columns 21 and 22 in quantity mode, column 11 otherwise.
            If ReportFilters(4) = "Y" Then
                MastList.Columns.Add(totalmonth(10) & " Qty.", 70, HorizontalAlignment.Right)
                MastList.Columns.Add("Amt.", 70, HorizontalAlignment.Right)
            Else
                MastList.Columns.Add(totalmonth(10) & " Amt.", 70, HorizontalAlignment.Right)
            End If

            ' Twelfth month slot: columns 23 and 24 in quantity mode, column 12 otherwise.
            If ReportFilters(4) = "Y" Then
                MastList.Columns.Add(totalmonth(11) & " Qty.", 70, HorizontalAlignment.Right)
                MastList.Columns.Add("Amt.", 70, HorizontalAlignment.Right)
            Else
                MastList.Columns.Add(totalmonth(11) & " Amt.", 70, HorizontalAlignment.Right)
            End If

            ' In quantity mode the closing columns are 25 (Total Qty) and 26 (Total Amt). In
            ' amount-only mode Total Amt is column 13. The row and footer totals are written to
            ' these indexes below.
            If ReportFilters(4) = "Y" Then
                MastList.Columns.Add("Total Qty", 70, HorizontalAlignment.Right)
            End If
            MastList.Columns.Add("Total Amt", 70, HorizontalAlignment.Right)

            ' Details view is what makes the added columns and each item's subitems display as a
            ' grid.
            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True


            ' Called only after the full column set exists, passing the report key string together
            ' with the list.
            TagListview1("onclickPartywiseGrpMonthSaleAnalysis", MastList)

            ' Only entries 0 to 26 in quantity mode, or 0 to 13 in amount-only mode, line up with
            ' columns. The same buffer is reused for every party row.
            Dim Arr(100) As String
            LoadLableHeading(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            ' The group name shown here is the same value that is turned into a parent code for
            ' the party query below.
            Lbl_Header2.Text = "Account Group Name : " & ReportFilters(0)
            Lbl_Header3.Text = "Monthly"
            ' Header 4 is set only when the MC filter flag is "Y"; otherwise this method leaves
            ' that label untouched.
            If ReportFilters(1) = "Y" Then
                Lbl_Header4.Text = "MC Name : " & ReportFilters(2)
            End If
            ' Initial zeroing. The same variables are reset again at the top of every party, so
            ' these values never reach a row.
            TotalQ = 0
            TotalA = 0
            MF1Q = 0
            MF1A = 0
            MF2Q = 0
            MF2A = 0
            MF3Q = 0
            MF3A = 0
            MF4Q = 0
            MF4A = 0
            MF5Q = 0
            MF5A = 0
            MF6Q = 0
            MF6A = 0
            MF7Q = 0
            MF7A = 0
            MF8Q = 0
            MF8A = 0
            MF9Q = 0
            MF9A = 0
            MF10Q = 0
            MF10A = 0
            MF11Q = 0
            MF11A = 0
            MF12Q = 0
            MF12A = 0
            TAUT = 999999999999999999

            ' Parties are the master1 rows whose parentgrp is the code of the group named in
            ' ReportFilters(0) and whose mastertype is 2. The order by name makes rows appear in
            ' name order. The looked-up code is concatenated into the SQL text.
            _groupcode = "select code,name from master1 where parentgrp = " & MasterData.MasterName2Code(ReportFilters(0), 1, 0) & " and mastertype=2 order by name "
            rs = New Recordset
            ' rs stays open for the whole loop, and its code and name fields drive one sales query
            ' and at most one row per party. If the group has no parties, the loop body never runs
            ' and the list keeps only its columns.
            rs = QueryExecutor.RunSqlQueryReturn(_groupcode, 1)

            ' Starts at 1 so the first party already moves the bar off zero.
            reportCounter = 1
            Dim RepotStrQuery As String
            ' Runs once per party. Each pass resets the slots, queries that party's sales, fills
            ' the row buffer, adds into the footers and moves to the next party.
            Do While Not rs.EOF

                ' Checked before any work for the party. An abort keeps every row added so far,
                ' skips the rest, and still runs the code after the loop.
                If (reportAbort = True) Then Exit Do

                ' The division of the two Long values yields a Double before scaling. With 4
                ' parties the bar reads 25, 50, 75, then 100.
                PrgressBar.Value = (reportCounter / rs.RecordCount) * 100
                reportCounter = reportCounter + 1

                ' Clears the reused row buffer before this party's values go in. Slots 0 to 27
                ' cover every index either mode writes.
                Arr(0) = ""
                Arr(1) = ""
                Arr(2) = ""
                Arr(3) = ""
                Arr(4) = ""
                Arr(5) = ""
                Arr(6) = ""
                Arr(7) = ""
                Arr(8) = ""
                Arr(9) = ""
                Arr(10) = ""
                Arr(11) = ""
                Arr(12) = ""
                Arr(13) = ""
                Arr(14) = ""
                Arr(15) = ""
                Arr(16) = ""
                Arr(17) = ""
                Arr(18) = ""
                Arr(19) = ""
                Arr(20) = ""
                Arr(21) = ""
                Arr(22) = ""
                Arr(23) = ""
                Arr(24) = ""
                Arr(25) = ""
                Arr(26) = ""
                Arr(27) = ""

                ' The per-party reset is required. A month with no sales returns no row from the
                ' query, so its slot is never assigned and would otherwise keep the previous
                ' party's figure.
                TotalQ = 0
                TotalA = 0
                MF1Q = 0
                MF1A = 0
                MF2Q = 0
                MF2A = 0
                MF3Q = 0
                MF3A = 0
                MF4Q = 0
                MF4A = 0
                MF5Q = 0
                MF5A = 0
                MF6Q = 0
                MF6A = 0
                MF7Q = 0
                MF7A = 0
                MF8Q = 0
                MF8A = 0
                MF9Q = 0
                MF9A = 0
                MF10Q = 0
                MF10A = 0
                MF11Q = 0
                MF11A = 0
                MF12Q = 0
                MF12A = 0
                ' Only the exact value "N" runs the query without an MC condition. Any other
                ' value, not only "Y", takes the branch that adds the tran1.v2 condition.
                If ReportFilters(1) = "N" Then
                    RepotStrQuery = "SELECT  "
                    ' Under Acc_Model the month column gets no alias, while the other model names
                    ' it m. Rows are therefore read through Fields(0), so the month must stay the
                    ' first selected column.
                    If gReportTechStr = "Acc_Model" Then
                        RepotStrQuery &= "  month(tran2.Dated)"
                    Else
                        RepotStrQuery &= " month(tran2.Dated) as m"
                    End If
                    ' netqty and netamt are the names read below. Renaming either alias breaks the
                    ' Fields("netqty") and Fields("netamt") lookups.
                    RepotStrQuery &= ",sum(tran2.v145) as netqty ,sum(tran2.v3) as netamt "
                    ' Although the join is LEFT, the WHERE conditions on tran1 columns drop any
                    ' Tran2 row that has no matching Tran1 voucher.
                    RepotStrQuery &= " FROM Tran2   LEFT JOIN Tran1  ON tran2.vchcode= tran1.vchcode "
                    ' Only the twelve months from aDatefrom are summed, so each month number
                    ' grouped by stands for one month of the books year. The party code is
                    ' placed directly into the SQL text.
                    RepotStrQuery &= " where tran2.trantype=1 and tran1.v1 in (" & rs.Fields("code").Value & ") and tran1.vchtype in (9,3) and tran2.dated >= ? and tran2.dated < ? group by month(tran2.dated)  "

                Else
                    ' The same query as above plus a restriction on tran1.v2. Keep the SELECT
                    ' lists of both branches identical, because one reading loop serves both.
                    RepotStrQuery = "SELECT  "
                    If gReportTechStr = "Acc_Model" Then
                        RepotStrQuery &= "  month(tran2.Dated)"
                    Else
                        RepotStrQuery &= " month(tran2.Dated) as m"
                    End If
                    RepotStrQuery &= ",sum(tran2.v145) as netqty ,sum(tran2.v3) as netamt "
                    RepotStrQuery &= " FROM Tran2   LEFT JOIN Tran1  ON tran2.vchcode= tran1.vchcode "
                    ' The MC code is looked up from the name in ReportFilters(2) and concatenated
                    ' into the text, in the same way as the party code.
                    RepotStrQuery &= " where tran2.trantype=1 and tran1.v1 in (" & rs.Fields("code").Value & ") and tran1.v2 in (" & MasterData.MasterName2Code(ReportFilters(2), 11, 0) & ") and tran1.vchtype in (9,3) and tran2.dated >= ? and tran2.dated < ? group by month(tran2.dated)  "

                End If

                ' The New here is replaced at once by the recordset that RunParamQuery returns.
                Dim tmp As New ADODB.Recordset
                ' The two parameters fill the ? marks in order. The first bound, aDatefrom, is
                ' inclusive; the second, twelve months later, is exclusive. So exactly twelve
                ' calendar months are covered and each month number can appear at most once.
                tmp = AccountingVoucherUDT.RunParamQuery(RepotStrQuery, New Object() {aDatefrom, DateAdd(DateInterval.Month, 12, aDatefrom)})

                ' Reads one row per month that has matching sales; months without any are simply
                ' absent.
                Do While Not tmp.EOF
                    ' Each row matches exactly one slot, because the twelve numbers in
                    ' totalmonthno are all different. Example: with books starting in month 4, a
                    ' row with month 5, netqty 10 and netamt 2500 fails this test and matches slot
                    ' 1 below. It sets MF2Q to 10 and MF2A to 2500, and raises TotalQ and TotalA
                    ' by the same amounts.
                    If tmp.Fields(0).Value = totalmonthno(0) Then
                        ' The totals are signed sums, so a negative month lowers them. The display
                        ' code later decides how each sign is shown.
                        TotalQ = TotalQ + tmp.Fields("netqty").Value
                        TotalA = TotalA + tmp.Fields("netamt").Value

                        MF1Q = tmp.Fields("netqty").Value
                        MF1A = tmp.Fields("netamt").Value
                    End If

                    ' Slot 1 is the month right after the books-start month; the remaining tests
                    ' follow the same pattern.
                    If tmp.Fields(0).Value = totalmonthno(1) Then
                        MF2Q = tmp.Fields("netqty").Value
                        MF2A = tmp.Fields("netamt").Value
                        TotalQ = TotalQ + tmp.Fields("netqty").Value
                        TotalA = TotalA + tmp.Fields("netamt").Value
                    End If

                    If tmp.Fields(0).Value = totalmonthno(2) Then
                        MF3Q = tmp.Fields("netqty").Value
                        MF3A = tmp.Fields("netamt").Value
                        TotalQ = TotalQ + tmp.Fields("netqty").Value
                        TotalA = TotalA + tmp.Fields("netamt").Value
                    End If

                    If tmp.Fields(0).Value = totalmonthno(3) Then
                        MF4Q = tmp.Fields("netqty").Value
                        MF4A = tmp.Fields("netamt").Value
                        TotalQ = TotalQ + tmp.Fields("netqty").Value
                        TotalA = TotalA + tmp.Fields("netamt").Value
                    End If

                    If tmp.Fields(0).Value = totalmonthno(4) Then
                        MF5Q = tmp.Fields("netqty").Value
                        MF5A = tmp.Fields("netamt").Value
                        TotalQ = TotalQ + tmp.Fields("netqty").Value
                        TotalA = TotalA + tmp.Fields("netamt").Value
                    End If

                    If tmp.Fields(0).Value = totalmonthno(5) Then
                        MF6Q = tmp.Fields("netqty").Value
                        MF6A = tmp.Fields("netamt").Value
                        TotalQ = TotalQ + tmp.Fields("netqty").Value
                        TotalA = TotalA + tmp.Fields("netamt").Value
                    End If

                    If tmp.Fields(0).Value = totalmonthno(6) Then
                        MF7Q = tmp.Fields("netqty").Value
                        MF7A = tmp.Fields("netamt").Value
                        TotalQ = TotalQ + tmp.Fields("netqty").Value
                        TotalA = TotalA + tmp.Fields("netamt").Value
                    End If

                    If tmp.Fields(0).Value = totalmonthno(7) Then
                        MF8Q = tmp.Fields("netqty").Value
                        MF8A = tmp.Fields("netamt").Value
                        TotalQ = TotalQ + tmp.Fields("netqty").Value
                        TotalA = TotalA + tmp.Fields("netamt").Value
                    End If

                    If tmp.Fields(0).Value = totalmonthno(8) Then
                        MF9Q = tmp.Fields("netqty").Value
                        MF9A = tmp.Fields("netamt").Value
                        TotalQ = TotalQ + tmp.Fields("netqty").Value
                        TotalA = TotalA + tmp.Fields("netamt").Value
                    End If

                    If tmp.Fields(0).Value = totalmonthno(9) Then
                        MF10Q = tmp.Fields("netqty").Value
                        MF10A = tmp.Fields("netamt").Value
                        TotalQ = TotalQ + tmp.Fields("netqty").Value
                        TotalA = TotalA + tmp.Fields("netamt").Value
                    End If

                    If tmp.Fields(0).Value = totalmonthno(10) Then
                        MF11Q = tmp.Fields("netqty").Value
                        MF11A = tmp.Fields("netamt").Value
                        TotalQ = TotalQ + tmp.Fields("netqty").Value
                        TotalA = TotalA + tmp.Fields("netamt").Value
                    End If

                    ' Slot 11 is the last month of the range, the one just before the next
                    ' books-start month.
                    If tmp.Fields(0).Value = totalmonthno(11) Then
                        MF12Q = tmp.Fields("netqty").Value
                        MF12A = tmp.Fields("netamt").Value
                        TotalQ = TotalQ + tmp.Fields("netqty").Value
                        TotalA = TotalA + tmp.Fields("netamt").Value
                    End If
                    ' Without this step the inner loop would never reach EOF.
                    tmp.MoveNext()
                Loop

                ' When ReportFilters(3) is "Y", every party the query returned gets a row, even
                ' one with no sales at all. Such a party's cells stay blank and add nothing to the
                ' footers. Any other value falls to the branch that keeps only parties with a
                ' non-zero total.
                If ReportFilters(3) = "Y" Then
                    ' The party name fills column 0 in both modes.
                    Arr(0) = rs.Fields("name").Value

                    ' In quantity mode the first month fills Arr(1) and Arr(2), which match
                    ' columns 1 and 2.
                    If ReportFilters(4) = "Y" Then
                        ' If either figure is negative, both are multiplied by -1 together. MF1Q =
                        ' -5 and MF1A = -1200 show as 5 and 1200. MF1Q = 3 with MF1A = -100 shows
                        ' -3 and 100, because the pair is flipped as one.
                        If MF1Q < 0 Or MF1A < 0 Then
                            Arr(1) = CStr(Format(MF1Q * -1, 2))
                            ' Throw_Total_Footer is a String array. A blank or whitespace entry is
                            ' set to 0, stored as the text "0", so that CDbl on the next line has
                            ' a number to parse.
                            If Len(Trim(Throw_Total_Footer(1))) = 0 Then Throw_Total_Footer(1) = 0
                            ' The footer keeps its running total as formatted text. Each step
                            ' parses it, adds the shown value and formats it back to two decimals.
                            ' Because the shown value is the flipped one, a negative month adds
                            ' its magnitude: parties with 2000 and -500 in this slot give a footer
                            ' of 2500.
                            Throw_Total_Footer(1) = Format(CDbl(Throw_Total_Footer(1)) + (MF1Q * -1), 2)
                            Arr(2) = CStr(Format(MF1A * -1, 2))
                            If Len(Trim(Throw_Total_Footer(2))) = 0 Then Throw_Total_Footer(2) = 0
                            Throw_Total_Footer(2) = Format(CDbl(Throw_Total_Footer(2)) + (MF1A * -1), 2)
                        ElseIf MF1Q > 0 Or MF1A > 0 Then
                            Arr(1) = CStr(Format(MF1Q, 2))
                            If Len(Trim(Throw_Total_Footer(1))) = 0 Then Throw_Total_Footer(1) = 0
                            Throw_Total_Footer(1) = Format(CDbl(Throw_Total_Footer(1)) + (MF1Q), 2)
                            Arr(2) = CStr(Format(MF1A, 2))
                            If Len(Trim(Throw_Total_Footer(2))) = 0 Then Throw_Total_Footer(2) = 0
                            Throw_Total_Footer(2) = Format(CDbl(Throw_Total_Footer(2)) + (MF1A), 2)
                        Else
                            ' Both figures are zero: the cells stay blank and the footers do not
                            ' change.
                            Arr(1) = ""
                            Arr(2) = ""
                        End If
                    Else
                        ' In amount-only mode the quantity is ignored and the first month goes to
                        ' Arr(1), column 1, turned positive when it is negative.
                        If MF1A < 0 Then
                            Arr(1) = CStr(Format(MF1A * -1, 2))
                            If Len(Trim(Throw_Total_Footer(1))) = 0 Then Throw_Total_Footer(1) = 0
                            Throw_Total_Footer(1) = Format(CDbl(Throw_Total_Footer(1)) + (MF1A * -1), 2)
                        ElseIf MF1A > 0 Then
                            Arr(1) = CStr(Format(MF1A, 2))
                            If Len(Trim(Throw_Total_Footer(1))) = 0 Then Throw_Total_Footer(1) = 0
                            Throw_Total_Footer(1) = Format(CDbl(Throw_Total_Footer(1)) + (MF1A), 2)
                        Else
                            Arr(1) = ""
                        End If
                    End If


                    ' Second month: Arr(3) and Arr(4) in quantity mode, Arr(2) in amount-only
                    ' mode. Each cell is paired with the footer entry of the same index.
                    If ReportFilters(4) = "Y" Then
                        If MF2Q < 0 Or MF2A < 0 Then
                            Arr(3) = CStr(Format(MF2Q * -1, 2))
                            If Len(Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0
                            Throw_Total_Footer(3) = Format(CDbl(Throw_Total_Footer(3)) + (MF2Q * -1), 2)
                            Arr(4) = CStr(Format(MF2A * -1, 2))
                            If Len(Trim(Throw_Total_Footer(4))) = 0 Then Throw_Total_Footer(4) = 0
                            Throw_Total_Footer(4) = Format(CDbl(Throw_Total_Footer(4)) + (MF2A * -1), 2)
                        ElseIf MF2Q > 0 Or MF2A > 0 Then
                            Arr(3) = CStr(Format(MF2Q, 2))
                            If Len(Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0
                            Throw_Total_Footer(3) = Format(CDbl(Throw_Total_Footer(3)) + (MF2Q), 2)
                            Arr(4) = CStr(Format(MF2A, 2))
                            If Len(Trim(Throw_Total_Footer(4))) = 0 Then Throw_Total_Footer(4) = 0
                            Throw_Total_Footer(4) = Format(CDbl(Throw_Total_Footer(4)) + (MF2A), 2)
                        Else
                            Arr(3) = ""
                            Arr(4) = ""
                        End If
                    Else
                        ' In amount-only mode the cell index equals the slot number, here 2. In
                        ' quantity mode the same index 2 holds the first month's amount.
                        If MF2A < 0 Then
                            Arr(2) = CStr(Format(MF2A * -1, 2))
                            If Len(Trim(Throw_Total_Footer(2))) = 0 Then Throw_Total_Footer(2) = 0
                            Throw_Total_Footer(2) = Format(CDbl(Throw_Total_Footer(2)) + (MF2A * -1), 2)
                        ElseIf MF2A > 0 Then
                            Arr(2) = CStr(Format(MF2A, 2))
                            If Len(Trim(Throw_Total_Footer(2))) = 0 Then Throw_Total_Footer(2) = 0
                            Throw_Total_Footer(2) = Format(CDbl(Throw_Total_Footer(2)) + (MF2A), 2)
                        Else
                            Arr(2) = ""
                        End If
                    End If


                    ' Third month: Arr(5) and Arr(6) in quantity mode, Arr(3) in amount-only mode.
                    If ReportFilters(4) = "Y" Then
                        If MF3Q < 0 Or MF3A < 0 Then
                            Arr(5) = CStr(Format(MF3Q * -1, 2))
                            If Len(Trim(Throw_Total_Footer(5))) = 0 Then Throw_Total_Footer(5) = 0
                            Throw_Total_Footer(5) = Format(CDbl(Throw_Total_Footer(5)) + (MF3Q * -1), 2)
                            Arr(6) = CStr(Format(MF3A * -1, 2))
                            If Len(Trim(Throw_Total_Footer(6))) = 0 Then Throw_Total_Footer(6) = 0
                            Throw_Total_Footer(6) = Format(CDbl(Throw_Total_Footer(6)) + (MF3A * -1), 2)
                        ElseIf MF3Q > 0 Or MF3A > 0 Then
                            Arr(5) = CStr(Format(MF3Q, 2))
                            If Len(Trim(Throw_Total_Footer(5))) = 0 Then Throw_Total_Footer(5) = 0
                            Throw_Total_Footer(5) = Format(CDbl(Throw_Total_Footer(5)) + (MF3Q), 2)
                            Arr(6) = CStr(Format(MF3A, 2))
                            If Len(Trim(Throw_Total_Footer(6))) = 0 Then Throw_Total_Footer(6) = 0
                            Throw_Total_Footer(6) = Format(CDbl(Throw_Total_Footer(6)) + (MF3A), 2)
                        Else
                            Arr(5) = ""
                            Arr(6) = ""
                        End If
                    Else
                        ' Amount-only third month. Footer 3 here collects the third month's
                        ' amounts, while in quantity mode footer 3 collects the second month's
                        ' quantities.
                        If MF3A < 0 Then
                            Arr(3) = CStr(Format(MF3A * -1, 2))
                            If Len(Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0
                            Throw_Total_Footer(3) = Format(CDbl(Throw_Total_Footer(3)) + (MF3A * -1), 2)
                        ElseIf MF3A > 0 Then
                            Arr(3) = CStr(Format(MF3A, 2))
                            If Len(Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0
                            Throw_Total_Footer(3) = Format(CDbl(Throw_Total_Footer(3)) + (MF3A), 2)
                        Else
                            Arr(3) = ""
                        End If
                    End If


                    ' Fourth month: Arr(7) and Arr(8) in quantity mode, Arr(4) in amount-only
                    ' mode. A footer index means a different column in each mode, so both layouts
                    ' must move together if one changes.
                    If ReportFilters(4) = "Y" Then
                        If MF4Q < 0 Or MF4A < 0 Then
                            Arr(7) = CStr(Format(MF4Q * -1, 2))
                            If Len(Trim(Throw_Total_Footer(7))) = 0 Then Throw_Total_Footer(7) = 0
                            Throw_Total_Footer(7) = Format(CDbl(Throw_Total_Footer(7)) + (MF4Q * -1), 2)
                            Arr(8) = CStr(Format(MF4A * -1, 2))
                            If Len(Trim(Throw_Total_Footer(8))) = 0 Then Throw_Total_Footer(8) = 0
                            Throw_Total_Footer(8) = Format(CDbl(Throw_Total_Footer(8)) + (MF4A * -1), 2)
                        ElseIf MF4Q > 0 Or MF4A > 0 Then
                            Arr(7) = CStr(Format(MF4Q, 2))
                            If Len(Trim(Throw_Total_Footer(7))) = 0 Then Throw_Total_Footer(7) = 0
                            Throw_Total_Footer(7) = Format(CDbl(Throw_Total_Footer(7)) + (MF4Q), 2)
                            Arr(8) = CStr(Format(MF4A, 2))
                            If Len(Trim(Throw_Total_Footer(8))) = 0 Then Throw_Total_Footer(8) = 0
                            Throw_Total_Footer(8) = Format(CDbl(Throw_Total_Footer(8)) + (MF4A), 2)
                        Else
                            Arr(7) = ""
                            Arr(8) = ""
                        End If
                    Else
                        If MF4A < 0 Then
                            Arr(4) = CStr(Format(MF4A * -1, 2))
                            If Len(Trim(Throw_Total_Footer(4))) = 0 Then Throw_Total_Footer(4) = 0
                            Throw_Total_Footer(4) = Format(CDbl(Throw_Total_Footer(4)) + (MF4A * -1), 2)
                        ElseIf MF4A > 0 Then
                            Arr(4) = CStr(Format(MF4A, 2))
                            If Len(Trim(Throw_Total_Footer(4))) = 0 Then Throw_Total_Footer(4) = 0
                            Throw_Total_Footer(4) = Format(CDbl(Throw_Total_Footer(4)) + (MF4A), 2)
                        Else
                            Arr(4) = ""
                        End If
                    End If


                    ' Fifth month: Arr(9) and Arr(10) in quantity mode, Arr(5) in amount-only
                    ' mode.
                    If ReportFilters(4) = "Y" Then
                        If MF5Q < 0 Or MF5A < 0 Then
                            Arr(9) = CStr(Format(MF5Q * -1, 2))
                            If Len(Trim(Throw_Total_Footer(9))) = 0 Then Throw_Total_Footer(9) = 0
                            Throw_Total_Footer(9) = Format(CDbl(Throw_Total_Footer(9)) + (MF5Q * -1), 2)
                            Arr(10) = CStr(Format(MF5A * -1, 2))
                            If Len(Trim(Throw_Total_Footer(10))) = 0 Then Throw_Total_Footer(10) = 0
                            Throw_Total_Footer(10) = Format(CDbl(Throw_Total_Footer(10)) + (MF5A * -1), 2)
                        ElseIf MF5Q > 0 Or MF5A > 0 Then
                            Arr(9) = CStr(Format(MF5Q, 2))
                            If Len(Trim(Throw_Total_Footer(9))) = 0 Then Throw_Total_Footer(9) = 0
                            Throw_Total_Footer(9) = Format(CDbl(Throw_Total_Footer(9)) + (MF5Q), 2)
                            Arr(10) = CStr(Format(MF5A, 2))
                            If Len(Trim(Throw_Total_Footer(10))) = 0 Then Throw_Total_Footer(10) = 0
                            Throw_Total_Footer(10) = Format(CDbl(Throw_Total_Footer(10)) + (MF5A), 2)
                        Else
                            Arr(9) = ""
                            Arr(10) = ""
                        End If
                    Else
                        If MF5A < 0 Then
                            Arr(5) = CStr(Format(MF5A * -1, 2))
                            If Len(Trim(Throw_Total_Footer(5))) = 0 Then Throw_Total_Footer(5) = 0
                            Throw_Total_Footer(5) = Format(CDbl(Throw_Total_Footer(5)) + (MF5A * -1), 2)
                        ElseIf MF5A > 0 Then
                            Arr(5) = CStr(Format(MF5A, 2))
                            If Len(Trim(Throw_Total_Footer(5))) = 0 Then Throw_Total_Footer(5) = 0
                            Throw_Total_Footer(5) = Format(CDbl(Throw_Total_Footer(5)) + (MF5A), 2)
                        Else
                            Arr(5) = ""
                        End If
                    End If


                    ' Sixth month: Arr(11) and Arr(12) in quantity mode, Arr(6) in amount-only
                    ' mode.
                    If ReportFilters(4) = "Y" Then
                        If MF6Q < 0 Or MF6A < 0 Then
                            Arr(11) = CStr(Format(MF6Q * -1, 2))
                            If Len(Trim(Throw_Total_Footer(11))) = 0 Then Throw_Total_Footer(11) = 0
                            Throw_Total_Footer(11) = Format(CDbl(Throw_Total_Footer(11)) + (MF6Q * -1), 2)
                            Arr(12) = CStr(Format(MF6A * -1, 2))
                            If Len(Trim(Throw_Total_Footer(12))) = 0 Then Throw_Total_Footer(12) = 0
                            Throw_Total_Footer(12) = Format(CDbl(Throw_Total_Footer(12)) + (MF6A * -1), 2)
                        ElseIf MF6Q > 0 Or MF6A > 0 Then
                            Arr(11) = CStr(Format(MF6Q, 2))
                            If Len(Trim(Throw_Total_Footer(11))) = 0 Then Throw_Total_Footer(11) = 0
                            Throw_Total_Footer(11) = Format(CDbl(Throw_Total_Footer(11)) + (MF6Q), 2)
                            Arr(12) = CStr(Format(MF6A, 2))
                            If Len(Trim(Throw_Total_Footer(12))) = 0 Then Throw_Total_Footer(12) = 0
                            Throw_Total_Footer(12) = Format(CDbl(Throw_Total_Footer(12)) + (MF6A), 2)
                        Else
                            Arr(11) = ""
                            Arr(12) = ""
                        End If
                    Else
                        If MF6A < 0 Then
                            Arr(6) = CStr(Format(MF6A * -1, 2))
                            If Len(Trim(Throw_Total_Footer(6))) = 0 Then Throw_Total_Footer(6) = 0
                            Throw_Total_Footer(6) = Format(CDbl(Throw_Total_Footer(6)) + (MF6A * -1), 2)
                        ElseIf MF6A > 0 Then
                            Arr(6) = CStr(Format(MF6A, 2))
                            If Len(Trim(Throw_Total_Footer(6))) = 0 Then Throw_Total_Footer(6) = 0
                            Throw_Total_Footer(6) = Format(CDbl(Throw_Total_Footer(6)) + (MF6A), 2)
                        Else
                            Arr(6) = ""
                        End If
                    End If


                    ' Seventh month: Arr(13) and Arr(14) in quantity mode, Arr(7) in amount-only
                    ' mode. Index 13 is the seventh month's quantity here, but the total amount in
                    ' amount-only mode.
                    If ReportFilters(4) = "Y" Then
                        If MF7Q < 0 Or MF7A < 0 Then
                            Arr(13) = CStr(Format(MF7Q * -1, 2))
                            If Len(Trim(Throw_Total_Footer(13))) = 0 Then Throw_Total_Footer(13) = 0
                            Throw_Total_Footer(13) = Format(CDbl(Throw_Total_Footer(13)) + (MF7Q * -1), 2)
                            Arr(14) = CStr(Format(MF7A * -1, 2))
                            If Len(Trim(Throw_Total_Footer(14))) = 0 Then Throw_Total_Footer(14) = 0
                            Throw_Total_Footer(14) = Format(CDbl(Throw_Total_Footer(14)) + (MF7A * -1), 2)
                        ElseIf MF7Q > 0 Or MF7A > 0 Then
                            Arr(13) = CStr(Format(MF7Q, 2))
                            If Len(Trim(Throw_Total_Footer(13))) = 0 Then Throw_Total_Footer(13) = 0
                            Throw_Total_Footer(13) = Format(CDbl(Throw_Total_Footer(13)) + (MF7Q), 2)
                            Arr(14) = CStr(Format(MF7A, 2))
                            If Len(Trim(Throw_Total_Footer(14))) = 0 Then Throw_Total_Footer(14) = 0
                            Throw_Total_Footer(14) = Format(CDbl(Throw_Total_Footer(14)) + (MF7A), 2)
                        Else
                            Arr(13) = ""
                            Arr(14) = ""
                        End If
                    Else
                        If MF7A < 0 Then
                            Arr(7) = CStr(Format(MF7A * -1, 2))
                            If Len(Trim(Throw_Total_Footer(7))) = 0 Then Throw_Total_Footer(7) = 0
                            Throw_Total_Footer(7) = Format(CDbl(Throw_Total_Footer(7)) + (MF7A * -1), 2)
                        ElseIf MF7A > 0 Then
                            Arr(7) = CStr(Format(MF7A, 2))
                            If Len(Trim(Throw_Total_Footer(7))) = 0 Then Throw_Total_Footer(7) = 0
                            Throw_Total_Footer(7) = Format(CDbl(Throw_Total_Footer(7)) + (MF7A), 2)
                        Else
                            Arr(7) = ""
                        End If
                    End If


                    ' Eighth month: Arr(15) and Arr(16) in quantity mode, Arr(8) in amount-only
                    ' mode.
                    If ReportFilters(4) = "Y" Then
                        If MF8Q < 0 Or MF8A < 0 Then
                            Arr(15) = CStr(Format(MF8Q * -1, 2))
                            If Len(Trim(Throw_Total_Footer(15))) = 0 Then Throw_Total_Footer(15) = 0
                            Throw_Total_Footer(15) = Format(CDbl(Throw_Total_Footer(15)) + (MF8Q * -1), 2)
                            Arr(16) = CStr(Format(MF8A * -1, 2))
                            If Len(Trim(Throw_Total_Footer(16))) = 0 Then Throw_Total_Footer(16) = 0
                            Throw_Total_Footer(16) = Format(CDbl(Throw_Total_Footer(16)) + (MF8A * -1), 2)
                        ElseIf MF8Q > 0 Or MF8A > 0 Then
                            Arr(15) = CStr(Format(MF8Q, 2))
                            If Len(Trim(Throw_Total_Footer(15))) = 0 Then Throw_Total_Footer(15) = 0
                            Throw_Total_Footer(15) = Format(CDbl(Throw_Total_Footer(15)) + (MF8Q), 2)
                            Arr(16) = CStr(Format(MF8A, 2))
                            If Len(Trim(Throw_Total_Footer(16))) = 0 Then Throw_Total_Footer(16) = 0
                            Throw_Total_Footer(16) = Format(CDbl(Throw_Total_Footer(16)) + (MF8A), 2)
                        Else
                            Arr(15) = ""
                            Arr(16) = ""
                        End If
                    Else
                        If MF8A < 0 Then
                            Arr(8) = CStr(Format(MF8A * -1, 2))
                            If Len(Trim(Throw_Total_Footer(8))) = 0 Then Throw_Total_Footer(8) = 0
                            Throw_Total_Footer(8) = Format(CDbl(Throw_Total_Footer(8)) + (MF8A * -1), 2)
                        ElseIf MF8A > 0 Then
                            Arr(8) = CStr(Format(MF8A, 2))
                            If Len(Trim(Throw_Total_Footer(8))) = 0 Then Throw_Total_Footer(8) = 0
                            Throw_Total_Footer(8) = Format(CDbl(Throw_Total_Footer(8)) + (MF8A), 2)
                        Else
                            Arr(8) = ""
                        End If
                    End If


                    ' Ninth month: Arr(17) and Arr(18) in quantity mode, Arr(9) in amount-only
                    ' mode.
                    If ReportFilters(4) = "Y" Then
                        If MF9Q < 0 Or MF9A < 0 Then
                            Arr(17) = CStr(Format(MF9Q * -1, 2))
                            If Len(Trim(Throw_Total_Footer(17))) = 0 Then Throw_Total_Footer(17) = 0
                            Throw_Total_Footer(17) = Format(CDbl(Throw_Total_Footer(17)) + (MF9Q * -1), 2)
                            Arr(18) = CStr(Format(MF9A * -1, 2))
                            If Len(Trim(Throw_Total_Footer(18))) = 0 Then Throw_Total_Footer(18) = 0
                            Throw_Total_Footer(18) = Format(CDbl(Throw_Total_Footer(18)) + (MF9A * -1), 2)
                        ElseIf MF9Q > 0 Or MF9A > 0 Then
                            Arr(17) = CStr(Format(MF9Q, 2))
                            If Len(Trim(Throw_Total_Footer(17))) = 0 Then Throw_Total_Footer(17) = 0
                            Throw_Total_Footer(17) = Format(CDbl(Throw_Total_Footer(17)) + (MF9Q), 2)
                            Arr(18) = CStr(Format(MF9A, 2))
                            If Len(Trim(Throw_Total_Footer(18))) = 0 Then Throw_Total_Footer(18) = 0
                            Throw_Total_Footer(18) = Format(CDbl(Throw_Total_Footer(18)) + (MF9A), 2)
                        Else
                            Arr(17) = ""
                            Arr(18) = ""
                        End If
                    Else
                        If MF9A < 0 Then
                            Arr(9) = CStr(Format(MF9A * -1, 2))
                            If Len(Trim(Throw_Total_Footer(9))) = 0 Then Throw_Total_Footer(9) = 0
                            Throw_Total_Footer(9) = Format(CDbl(Throw_Total_Footer(9)) + (MF9A * -1), 2)
                        ElseIf MF9A > 0 Then
                            Arr(9) = CStr(Format(MF9A, 2))
                            If Len(Trim(Throw_Total_Footer(9))) = 0 Then Throw_Total_Footer(9) = 0
                            Throw_Total_Footer(9) = Format(CDbl(Throw_Total_Footer(9)) + (MF9A), 2)
                        Else
                            Arr(9) = ""
                        End If
                    End If


                    ' Tenth month: Arr(19) and Arr(20) in quantity mode, Arr(10) in amount-only
                    ' mode.
                    If ReportFilters(4) = "Y" Then
                        If MF10Q < 0 Or MF10A < 0 Then
                            Arr(19) = CStr(Format(MF10Q * -1, 2))
                            If Len(Trim(Throw_Total_Footer(19))) = 0 Then Throw_Total_Footer(19) = 0
                            Throw_Total_Footer(19) = Format(CDbl(Throw_Total_Footer(19)) + (MF10Q * -1), 2)
                            Arr(20) = CStr(Format(MF10A * -1, 2))
                            If Len(Trim(Throw_Total_Footer(20))) = 0 Then Throw_Total_Footer(20) = 0
                            Throw_Total_Footer(20) = Format(CDbl(Throw_Total_Footer(20)) + (MF10A * -1), 2)
                        ElseIf MF10Q > 0 Or MF10A > 0 Then
                            Arr(19) = CStr(Format(MF10Q, 2))
                            If Len(Trim(Throw_Total_Footer(19))) = 0 Then Throw_Total_Footer(19) = 0
                            Throw_Total_Footer(19) = Format(CDbl(Throw_Total_Footer(19)) + (MF10Q), 2)
                            Arr(20) = CStr(Format(MF10A, 2))
                            If Len(Trim(Throw_Total_Footer(20))) = 0 Then Throw_Total_Footer(20) = 0
                            Throw_Total_Footer(20) = Format(CDbl(Throw_Total_Footer(20)) + (MF10A), 2)
                        Else
                            Arr(19) = ""
                            Arr(20) = ""
                        End If
                    Else
                        If MF10A < 0 Then
                            Arr(10) = CStr(Format(MF10A * -1, 2))
                            If Len(Trim(Throw_Total_Footer(10))) = 0 Then Throw_Total_Footer(10) = 0
                            Throw_Total_Footer(10) = Format(CDbl(Throw_Total_Footer(10)) + (MF10A * -1), 2)
                        ElseIf MF10A > 0 Then
                            Arr(10) = CStr(Format(MF10A, 2))
                            If Len(Trim(Throw_Total_Footer(10))) = 0 Then Throw_Total_Footer(10) = 0
                            Throw_Total_Footer(10) = Format(CDbl(Throw_Total_Footer(10)) + (MF10A), 2)
                        Else
                            Arr(10) = ""
                        End If
                    End If


                    ' Eleventh month: Arr(21) and Arr(22) in quantity mode, Arr(11) in amount-only
                    ' mode.
                    If ReportFilters(4) = "Y" Then
                        If MF11Q < 0 Or MF11A < 0 Then
                            Arr(21) = CStr(Format(MF11Q * -1, 2))
                            If Len(Trim(Throw_Total_Footer(21))) = 0 Then Throw_Total_Footer(21) = 0
                            Throw_Total_Footer(21) = Format(CDbl(Throw_Total_Footer(21)) + (MF11Q * -1), 2)
                            Arr(22) = CStr(Format(MF11A * -1, 2))
                            If Len(Trim(Throw_Total_Footer(22))) = 0 Then Throw_Total_Footer(22) = 0
                            Throw_Total_Footer(22) = Format(CDbl(Throw_Total_Footer(22)) + (MF11A * -1), 2)
                        ElseIf MF11Q > 0 Or MF11A > 0 Then
                            Arr(21) = CStr(Format(MF11Q, 2))
                            If Len(Trim(Throw_Total_Footer(21))) = 0 Then Throw_Total_Footer(21) = 0
                            Throw_Total_Footer(21) = Format(CDbl(Throw_Total_Footer(21)) + (MF11Q), 2)
                            Arr(22) = CStr(Format(MF11A, 2))
                            If Len(Trim(Throw_Total_Footer(22))) = 0 Then Throw_Total_Footer(22) = 0
                            Throw_Total_Footer(22) = Format(CDbl(Throw_Total_Footer(22)) + (MF11A), 2)
                        Else
                            Arr(21) = ""
                            Arr(22) = ""
                        End If
                    Else
                        If MF11A < 0 Then
                            Arr(11) = CStr(Format(MF11A * -1, 2))
                            If Len(Trim(Throw_Total_Footer(11))) = 0 Then Throw_Total_Footer(11) = 0
                            Throw_Total_Footer(11) = Format(CDbl(Throw_Total_Footer(11)) + (MF11A * -1), 2)
                        ElseIf MF11A > 0 Then
                            Arr(11) = CStr(Format(MF11A, 2))
                            If Len(Trim(Throw_Total_Footer(11))) = 0 Then Throw_Total_Footer(11) = 0
                            Throw_Total_Footer(11) = Format(CDbl(Throw_Total_Footer(11)) + (MF11A), 2)
                        Else
                            Arr(11) = ""
                        End If
                    End If


                    ' Twelfth month: Arr(23) and Arr(24) in quantity mode, Arr(12) in amount-only
                    ' mode. These are the last month cells before the totals.
                    If ReportFilters(4) = "Y" Then
                        If MF12Q < 0 Or MF12A < 0 Then
                            Arr(23) = CStr(Format(MF12Q * -1, 2))
                            If Len(Trim(Throw_Total_Footer(23))) = 0 Then Throw_Total_Footer(23) = 0
                            Throw_Total_Footer(23) = Format(CDbl(Throw_Total_Footer(23)) + (MF12Q * -1), 2)
                            Arr(24) = CStr(Format(MF12A * -1, 2))
                            If Len(Trim(Throw_Total_Footer(24))) = 0 Then Throw_Total_Footer(24) = 0
                            Throw_Total_Footer(24) = Format(CDbl(Throw_Total_Footer(24)) + (MF12A * -1), 2)
                        ElseIf MF12Q > 0 Or MF12A > 0 Then
                            Arr(23) = CStr(Format(MF12Q, 2))
                            If Len(Trim(Throw_Total_Footer(23))) = 0 Then Throw_Total_Footer(23) = 0
                            Throw_Total_Footer(23) = Format(CDbl(Throw_Total_Footer(23)) + (MF12Q), 2)
                            Arr(24) = CStr(Format(MF12A, 2))
                            If Len(Trim(Throw_Total_Footer(24))) = 0 Then Throw_Total_Footer(24) = 0
                            Throw_Total_Footer(24) = Format(CDbl(Throw_Total_Footer(24)) + (MF12A), 2)
                        Else
                            Arr(23) = ""
                            Arr(24) = ""
                        End If
                    Else
                        If MF12A < 0 Then
                            Arr(12) = CStr(Format(MF12A * -1, 2))
                            If Len(Trim(Throw_Total_Footer(12))) = 0 Then Throw_Total_Footer(12) = 0
                            Throw_Total_Footer(12) = Format(CDbl(Throw_Total_Footer(12)) + (MF12A * -1), 2)
                        ElseIf MF12A > 0 Then
                            Arr(12) = CStr(Format(MF12A, 2))
                            If Len(Trim(Throw_Total_Footer(12))) = 0 Then Throw_Total_Footer(12) = 0
                            Throw_Total_Footer(12) = Format(CDbl(Throw_Total_Footer(12)) + (MF12A), 2)
                        Else
                            Arr(12) = ""
                        End If
                    End If


                    ' Row totals use TotalQ and TotalA, the signed sums of the twelve slots, with
                    ' the same flip rule. Month cells are flipped one by one, so months of 800 and
                    ' -300 show as 800 and 300 while the total shows 500. The month cells
                    ' therefore need not add up to the total cell.
                    If ReportFilters(4) = "Y" Then
                        If TotalQ < 0 Or TotalA < 0 Then
                            Arr(25) = CStr(Format(TotalQ * -1, 2))
                            If Len(Trim(Throw_Total_Footer(25))) = 0 Then Throw_Total_Footer(25) = 0
                            Throw_Total_Footer(25) = Format(CDbl(Throw_Total_Footer(25)) + (TotalQ * -1), 2)
                            Arr(26) = CStr(Format(TotalA * -1, 2))
                            If Len(Trim(Throw_Total_Footer(26))) = 0 Then Throw_Total_Footer(26) = 0
                            Throw_Total_Footer(26) = Format(CDbl(Throw_Total_Footer(26)) + (TotalA * -1), 2)
                        ElseIf TotalQ > 0 Or TotalA > 0 Then
                            Arr(25) = CStr(Format(TotalQ, 2))
                            If Len(Trim(Throw_Total_Footer(25))) = 0 Then Throw_Total_Footer(25) = 0
                            Throw_Total_Footer(25) = Format(CDbl(Throw_Total_Footer(25)) + (TotalQ), 2)
                            Arr(26) = CStr(Format(TotalA, 2))
                            If Len(Trim(Throw_Total_Footer(26))) = 0 Then Throw_Total_Footer(26) = 0
                            Throw_Total_Footer(26) = Format(CDbl(Throw_Total_Footer(26)) + (TotalA), 2)
                        Else
                            Arr(25) = ""
                            Arr(26) = ""
                        End If
                    Else
                        ' The amount-only total goes to Arr(13) and footer 13, the last column of
                        ' that layout.
                        If TotalA < 0 Then
                            Arr(13) = CStr(Format(TotalA * -1, 2))
                            If Len(Trim(Throw_Total_Footer(13))) = 0 Then Throw_Total_Footer(13) = 0
                            Throw_Total_Footer(13) = Format(CDbl(Throw_Total_Footer(13)) + (TotalA * -1), 2)
                        ElseIf TotalA > 0 Then
                            Arr(13) = CStr(Format(TotalA, 2))
                            If Len(Trim(Throw_Total_Footer(13))) = 0 Then Throw_Total_Footer(13) = 0
                            Throw_Total_Footer(13) = Format(CDbl(Throw_Total_Footer(13)) + (TotalA), 2)
                        Else
                            Arr(13) = ""
                        End If
                    End If


                    ' The item is built from the whole Arr buffer; only the entries that line up
                    ' with columns are seen.
                    a = New System.Windows.Forms.ListViewItem(Arr)
                    ' The tag packs a report key, the party name, and ReportFilters 1, 2 and 4,
                    ' joined by semicolons with a trailing one. Splitting it on ";" yields six
                    ' fields, the last of them empty. The key string here differs from the one
                    ' passed to TagListview1.
                    a.Tag = "onclickPartyiseTransMonthSaleAnalysis" & ";" & rs.Fields("name").Value & ";" & ReportFilters(1) & ";" & ReportFilters(2) & ";" & ReportFilters(4) & ";"

                    ' Rows are added one at a time, in the name order of the party query.
                    MastList.Items.Add(a)
                Else
                    ' Without the show-all flag, a party is listed only when its signed
                    ' twelve-month quantity or amount total is non-zero. A party with +500 in one
                    ' month, -500 in another and no quantity has both totals at zero. It is left
                    ' out and adds nothing to the footers.
                    If TotalQ <> 0 Or TotalA <> 0 Then
                        ' From here the row is built exactly as in the show-all branch. Any change
                        ' to the cell or footer logic must be made in both copies.
                        Arr(0) = rs.Fields("name").Value

                        If ReportFilters(4) = "Y" Then
                            ' The same flip rule as in the first branch. At least one of the row
                            ' totals is non-zero here, yet this month may still be zero and then
                            ' gets blank cells.
                            If MF1Q < 0 Or MF1A < 0 Then
                                Arr(1) = CStr(Format(MF1Q * -1, 2))
                                If Len(Trim(Throw_Total_Footer(1))) = 0 Then Throw_Total_Footer(1) = 0
                                Throw_Total_Footer(1) = Format(CDbl(Throw_Total_Footer(1)) + (MF1Q * -1), 2)
                                Arr(2) = CStr(Format(MF1A * -1, 2))
                                If Len(Trim(Throw_Total_Footer(2))) = 0 Then Throw_Total_Footer(2) = 0
                                Throw_Total_Footer(2) = Format(CDbl(Throw_Total_Footer(2)) + (MF1A * -1), 2)
                            ElseIf MF1Q > 0 Or MF1A > 0 Then
                                Arr(1) = CStr(Format(MF1Q, 2))
                                If Len(Trim(Throw_Total_Footer(1))) = 0 Then Throw_Total_Footer(1) = 0
                                Throw_Total_Footer(1) = Format(CDbl(Throw_Total_Footer(1)) + (MF1Q), 2)
                                Arr(2) = CStr(Format(MF1A, 2))
                                If Len(Trim(Throw_Total_Footer(2))) = 0 Then Throw_Total_Footer(2) = 0
                                Throw_Total_Footer(2) = Format(CDbl(Throw_Total_Footer(2)) + (MF1A), 2)
                            Else
                                Arr(1) = ""
                                Arr(2) = ""
                            End If
                        Else
                            ' Amount-only first month: an amount of -750 shows as 750 in column 1
                            ' and adds 750 to footer 1.
                            If MF1A < 0 Then
                                Arr(1) = CStr(Format(MF1A * -1, 2))
                                If Len(Trim(Throw_Total_Footer(1))) = 0 Then Throw_Total_Footer(1) = 0
                                Throw_Total_Footer(1) = Format(CDbl(Throw_Total_Footer(1)) + (MF1A * -1), 2)
                            ElseIf MF1A > 0 Then
                                Arr(1) = CStr(Format(MF1A, 2))
                                If Len(Trim(Throw_Total_Footer(1))) = 0 Then Throw_Total_Footer(1) = 0
                                Throw_Total_Footer(1) = Format(CDbl(Throw_Total_Footer(1)) + (MF1A), 2)
                            Else
                                Arr(1) = ""
                            End If
                        End If


                        ' Second month pair: Arr(3) and Arr(4), feeding footers 3 and 4.
                        If ReportFilters(4) = "Y" Then
                            If MF2Q < 0 Or MF2A < 0 Then
                                Arr(3) = CStr(Format(MF2Q * -1, 2))
                                If Len(Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0
                                Throw_Total_Footer(3) = Format(CDbl(Throw_Total_Footer(3)) + (MF2Q * -1), 2)
                                Arr(4) = CStr(Format(MF2A * -1, 2))
                                If Len(Trim(Throw_Total_Footer(4))) = 0 Then Throw_Total_Footer(4) = 0
                                Throw_Total_Footer(4) = Format(CDbl(Throw_Total_Footer(4)) + (MF2A * -1), 2)
                            ElseIf MF2Q > 0 Or MF2A > 0 Then
                                Arr(3) = CStr(Format(MF2Q, 2))
                                If Len(Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0
                                Throw_Total_Footer(3) = Format(CDbl(Throw_Total_Footer(3)) + (MF2Q), 2)
                                Arr(4) = CStr(Format(MF2A, 2))
                                If Len(Trim(Throw_Total_Footer(4))) = 0 Then Throw_Total_Footer(4) = 0
                                Throw_Total_Footer(4) = Format(CDbl(Throw_Total_Footer(4)) + (MF2A), 2)
                            Else
                                Arr(3) = ""
                                Arr(4) = ""
                            End If
                        Else
                            ' The amount-only second month lands in Arr(2) and footer 2.
                            If MF2A < 0 Then
                                Arr(2) = CStr(Format(MF2A * -1, 2))
                                If Len(Trim(Throw_Total_Footer(2))) = 0 Then Throw_Total_Footer(2) = 0
                                Throw_Total_Footer(2) = Format(CDbl(Throw_Total_Footer(2)) + (MF2A * -1), 2)
                            ElseIf MF2A > 0 Then
                                Arr(2) = CStr(Format(MF2A, 2))
                                If Len(Trim(Throw_Total_Footer(2))) = 0 Then Throw_Total_Footer(2) = 0
                                Throw_Total_Footer(2) = Format(CDbl(Throw_Total_Footer(2)) + (MF2A), 2)
                            Else
                                Arr(2) = ""
                            End If
                        End If


                        ' Third month. Quantity-mode footers 5 and 6 accumulate across all listed
                        ' parties, so after parties with amounts 100 and 200 here, footer 6 holds
                        ' 300.
                        If ReportFilters(4) = "Y" Then
                            If MF3Q < 0 Or MF3A < 0 Then
                                Arr(5) = CStr(Format(MF3Q * -1, 2))
                                If Len(Trim(Throw_Total_Footer(5))) = 0 Then Throw_Total_Footer(5) = 0
                                Throw_Total_Footer(5) = Format(CDbl(Throw_Total_Footer(5)) + (MF3Q * -1), 2)
                                Arr(6) = CStr(Format(MF3A * -1, 2))
                                If Len(Trim(Throw_Total_Footer(6))) = 0 Then Throw_Total_Footer(6) = 0
                                Throw_Total_Footer(6) = Format(CDbl(Throw_Total_Footer(6)) + (MF3A * -1), 2)
                            ElseIf MF3Q > 0 Or MF3A > 0 Then
                                Arr(5) = CStr(Format(MF3Q, 2))
                                If Len(Trim(Throw_Total_Footer(5))) = 0 Then Throw_Total_Footer(5) = 0
                                Throw_Total_Footer(5) = Format(CDbl(Throw_Total_Footer(5)) + (MF3Q), 2)
                                Arr(6) = CStr(Format(MF3A, 2))
                                If Len(Trim(Throw_Total_Footer(6))) = 0 Then Throw_Total_Footer(6) = 0
                                Throw_Total_Footer(6) = Format(CDbl(Throw_Total_Footer(6)) + (MF3A), 2)
                            Else
                                Arr(5) = ""
                                Arr(6) = ""
                            End If
                        Else
                            If MF3A < 0 Then
                                Arr(3) = CStr(Format(MF3A * -1, 2))
                                If Len(Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0
                                Throw_Total_Footer(3) = Format(CDbl(Throw_Total_Footer(3)) + (MF3A * -1), 2)
                            ElseIf MF3A > 0 Then
                                Arr(3) = CStr(Format(MF3A, 2))
                                If Len(Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0
                                Throw_Total_Footer(3) = Format(CDbl(Throw_Total_Footer(3)) + (MF3A), 2)
                            Else
                                Arr(3) = ""
                            End If
                        End If


                        ' Fourth month. If footer 7 or 8 arrives blank, it is seeded with 0 before
                        ' the first add.
                        If ReportFilters(4) = "Y" Then
                            If MF4Q < 0 Or MF4A < 0 Then
                                Arr(7) = CStr(Format(MF4Q * -1, 2))
                                If Len(Trim(Throw_Total_Footer(7))) = 0 Then Throw_Total_Footer(7) = 0
                                Throw_Total_Footer(7) = Format(CDbl(Throw_Total_Footer(7)) + (MF4Q * -1), 2)
                                Arr(8) = CStr(Format(MF4A * -1, 2))
                                If Len(Trim(Throw_Total_Footer(8))) = 0 Then Throw_Total_Footer(8) = 0
                                Throw_Total_Footer(8) = Format(CDbl(Throw_Total_Footer(8)) + (MF4A * -1), 2)
                            ElseIf MF4Q > 0 Or MF4A > 0 Then
                                Arr(7) = CStr(Format(MF4Q, 2))
                                If Len(Trim(Throw_Total_Footer(7))) = 0 Then Throw_Total_Footer(7) = 0
                                Throw_Total_Footer(7) = Format(CDbl(Throw_Total_Footer(7)) + (MF4Q), 2)
                                Arr(8) = CStr(Format(MF4A, 2))
                                If Len(Trim(Throw_Total_Footer(8))) = 0 Then Throw_Total_Footer(8) = 0
                                Throw_Total_Footer(8) = Format(CDbl(Throw_Total_Footer(8)) + (MF4A), 2)
                            Else
                                Arr(7) = ""
                                Arr(8) = ""
                            End If
                        Else
                            If MF4A < 0 Then
                                Arr(4) = CStr(Format(MF4A * -1, 2))
                                If Len(Trim(Throw_Total_Footer(4))) = 0 Then Throw_Total_Footer(4) = 0
                                Throw_Total_Footer(4) = Format(CDbl(Throw_Total_Footer(4)) + (MF4A * -1), 2)
                            ElseIf MF4A > 0 Then
                                Arr(4) = CStr(Format(MF4A, 2))
                                If Len(Trim(Throw_Total_Footer(4))) = 0 Then Throw_Total_Footer(4) = 0
                                Throw_Total_Footer(4) = Format(CDbl(Throw_Total_Footer(4)) + (MF4A), 2)
                            Else
                                Arr(4) = ""
                            End If
                        End If


                        ' Fifth month: Arr(9) and Arr(10) in quantity mode, Arr(5) in amount-only
                        ' mode.
                        If ReportFilters(4) = "Y" Then
                            If MF5Q < 0 Or MF5A < 0 Then
                                Arr(9) = CStr(Format(MF5Q * -1, 2))
                                If Len(Trim(Throw_Total_Footer(9))) = 0 Then Throw_Total_Footer(9) = 0
                                Throw_Total_Footer(9) = Format(CDbl(Throw_Total_Footer(9)) + (MF5Q * -1), 2)
                                Arr(10) = CStr(Format(MF5A * -1, 2))
                                If Len(Trim(Throw_Total_Footer(10))) = 0 Then Throw_Total_Footer(10) = 0
                                Throw_Total_Footer(10) = Format(CDbl(Throw_Total_Footer(10)) + (MF5A * -1), 2)
                            ElseIf MF5Q > 0 Or MF5A > 0 Then
                                Arr(9) = CStr(Format(MF5Q, 2))
                                If Len(Trim(Throw_Total_Footer(9))) = 0 Then Throw_Total_Footer(9) = 0
                                Throw_Total_Footer(9) = Format(CDbl(Throw_Total_Footer(9)) + (MF5Q), 2)
                                Arr(10) = CStr(Format(MF5A, 2))
                                If Len(Trim(Throw_Total_Footer(10))) = 0 Then Throw_Total_Footer(10) = 0
                                Throw_Total_Footer(10) = Format(CDbl(Throw_Total_Footer(10)) + (MF5A), 2)
                            Else
                                Arr(9) = ""
                                Arr(10) = ""
                            End If
                        Else
                            If MF5A < 0 Then
                                Arr(5) = CStr(Format(MF5A * -1, 2))
                                If Len(Trim(Throw_Total_Footer(5))) = 0 Then Throw_Total_Footer(5) = 0
                                Throw_Total_Footer(5) = Format(CDbl(Throw_Total_Footer(5)) + (MF5A * -1), 2)
                            ElseIf MF5A > 0 Then
                                Arr(5) = CStr(Format(MF5A, 2))
                                If Len(Trim(Throw_Total_Footer(5))) = 0 Then Throw_Total_Footer(5) = 0
                                Throw_Total_Footer(5) = Format(CDbl(Throw_Total_Footer(5)) + (MF5A), 2)
                            Else
                                Arr(5) = ""
                            End If
                        End If


                        ' Sixth month. A quantity of 0 with an amount of 40 takes the positive
                        ' branch, so the quantity cell shows zero with two decimals rather than
                        ' staying blank. Only both figures at zero give blanks.
                        If ReportFilters(4) = "Y" Then
                            If MF6Q < 0 Or MF6A < 0 Then
                                Arr(11) = CStr(Format(MF6Q * -1, 2))
                                If Len(Trim(Throw_Total_Footer(11))) = 0 Then Throw_Total_Footer(11) = 0
                                Throw_Total_Footer(11) = Format(CDbl(Throw_Total_Footer(11)) + (MF6Q * -1), 2)
                                Arr(12) = CStr(Format(MF6A * -1, 2))
                                If Len(Trim(Throw_Total_Footer(12))) = 0 Then Throw_Total_Footer(12) = 0
                                Throw_Total_Footer(12) = Format(CDbl(Throw_Total_Footer(12)) + (MF6A * -1), 2)
                            ElseIf MF6Q > 0 Or MF6A > 0 Then
                                Arr(11) = CStr(Format(MF6Q, 2))
                                If Len(Trim(Throw_Total_Footer(11))) = 0 Then Throw_Total_Footer(11) = 0
                                Throw_Total_Footer(11) = Format(CDbl(Throw_Total_Footer(11)) + (MF6Q), 2)
                                Arr(12) = CStr(Format(MF6A, 2))
                                If Len(Trim(Throw_Total_Footer(12))) = 0 Then Throw_Total_Footer(12) = 0
                                Throw_Total_Footer(12) = Format(CDbl(Throw_Total_Footer(12)) + (MF6A), 2)
                            Else
                                Arr(11) = ""
                                Arr(12) = ""
                            End If
                        Else
                            If MF6A < 0 Then
                                Arr(6) = CStr(Format(MF6A * -1, 2))
                                If Len(Trim(Throw_Total_Footer(6))) = 0 Then Throw_Total_Footer(6) = 0
                                Throw_Total_Footer(6) = Format(CDbl(Throw_Total_Footer(6)) + (MF6A * -1), 2)
                            ElseIf MF6A > 0 Then
                                Arr(6) = CStr(Format(MF6A, 2))
                                If Len(Trim(Throw_Total_Footer(6))) = 0 Then Throw_Total_Footer(6) = 0
                                Throw_Total_Footer(6) = Format(CDbl(Throw_Total_Footer(6)) + (MF6A), 2)
                            Else
                                Arr(6) = ""
                            End If
                        End If


                        ' Seventh month: Arr(13) and Arr(14) in quantity mode, Arr(7) in
                        ' amount-only mode.
                        If ReportFilters(4) = "Y" Then
                            If MF7Q < 0 Or MF7A < 0 Then
                                Arr(13) = CStr(Format(MF7Q * -1, 2))
                                If Len(Trim(Throw_Total_Footer(13))) = 0 Then Throw_Total_Footer(13) = 0
                                Throw_Total_Footer(13) = Format(CDbl(Throw_Total_Footer(13)) + (MF7Q * -1), 2)
                                Arr(14) = CStr(Format(MF7A * -1, 2))
                                If Len(Trim(Throw_Total_Footer(14))) = 0 Then Throw_Total_Footer(14) = 0
                                Throw_Total_Footer(14) = Format(CDbl(Throw_Total_Footer(14)) + (MF7A * -1), 2)
                            ElseIf MF7Q > 0 Or MF7A > 0 Then
                                Arr(13) = CStr(Format(MF7Q, 2))
                                If Len(Trim(Throw_Total_Footer(13))) = 0 Then Throw_Total_Footer(13) = 0
                                Throw_Total_Footer(13) = Format(CDbl(Throw_Total_Footer(13)) + (MF7Q), 2)
                                Arr(14) = CStr(Format(MF7A, 2))
                                If Len(Trim(Throw_Total_Footer(14))) = 0 Then Throw_Total_Footer(14) = 0
                                Throw_Total_Footer(14) = Format(CDbl(Throw_Total_Footer(14)) + (MF7A), 2)
                            Else
                                Arr(13) = ""
                                Arr(14) = ""
                            End If
                        Else
                            If MF7A < 0 Then
                                Arr(7) = CStr(Format(MF7A * -1, 2))
                                If Len(Trim(Throw_Total_Footer(7))) = 0 Then Throw_Total_Footer(7) = 0
                                Throw_Total_Footer(7) = Format(CDbl(Throw_Total_Footer(7)) + (MF7A * -1), 2)
                            ElseIf MF7A > 0 Then
                                Arr(7) = CStr(Format(MF7A, 2))
                                If Len(Trim(Throw_Total_Footer(7))) = 0 Then Throw_Total_Footer(7) = 0
                                Throw_Total_Footer(7) = Format(CDbl(Throw_Total_Footer(7)) + (MF7A), 2)
                            Else
                                Arr(7) = ""
                            End If
                        End If


                        ' Eighth month: Arr(15) and Arr(16) in quantity mode, Arr(8) in
                        ' amount-only mode.
                        If ReportFilters(4) = "Y" Then
                            If MF8Q < 0 Or MF8A < 0 Then
                                Arr(15) = CStr(Format(MF8Q * -1, 2))
                                If Len(Trim(Throw_Total_Footer(15))) = 0 Then Throw_Total_Footer(15) = 0
                                Throw_Total_Footer(15) = Format(CDbl(Throw_Total_Footer(15)) + (MF8Q * -1), 2)
                                Arr(16) = CStr(Format(MF8A * -1, 2))
                                If Len(Trim(Throw_Total_Footer(16))) = 0 Then Throw_Total_Footer(16) = 0
                                Throw_Total_Footer(16) = Format(CDbl(Throw_Total_Footer(16)) + (MF8A * -1), 2)
                            ElseIf MF8Q > 0 Or MF8A > 0 Then
                                Arr(15) = CStr(Format(MF8Q, 2))
                                If Len(Trim(Throw_Total_Footer(15))) = 0 Then Throw_Total_Footer(15) = 0
                                Throw_Total_Footer(15) = Format(CDbl(Throw_Total_Footer(15)) + (MF8Q), 2)
                                Arr(16) = CStr(Format(MF8A, 2))
                                If Len(Trim(Throw_Total_Footer(16))) = 0 Then Throw_Total_Footer(16) = 0
                                Throw_Total_Footer(16) = Format(CDbl(Throw_Total_Footer(16)) + (MF8A), 2)
                            Else
                                Arr(15) = ""
                                Arr(16) = ""
                            End If
                        Else
                            If MF8A < 0 Then
                                Arr(8) = CStr(Format(MF8A * -1, 2))
                                If Len(Trim(Throw_Total_Footer(8))) = 0 Then Throw_Total_Footer(8) = 0
                                Throw_Total_Footer(8) = Format(CDbl(Throw_Total_Footer(8)) + (MF8A * -1), 2)
                            ElseIf MF8A > 0 Then
                                Arr(8) = CStr(Format(MF8A, 2))
                                If Len(Trim(Throw_Total_Footer(8))) = 0 Then Throw_Total_Footer(8) = 0
                                Throw_Total_Footer(8) = Format(CDbl(Throw_Total_Footer(8)) + (MF8A), 2)
                            Else
                                Arr(8) = ""
                            End If
                        End If


                        ' Ninth month: Arr(17) and Arr(18) in quantity mode, Arr(9) in amount-only
                        ' mode.
                        If ReportFilters(4) = "Y" Then
                            If MF9Q < 0 Or MF9A < 0 Then
                                Arr(17) = CStr(Format(MF9Q * -1, 2))
                                If Len(Trim(Throw_Total_Footer(17))) = 0 Then Throw_Total_Footer(17) = 0
                                Throw_Total_Footer(17) = Format(CDbl(Throw_Total_Footer(17)) + (MF9Q * -1), 2)
                                Arr(18) = CStr(Format(MF9A * -1, 2))
                                If Len(Trim(Throw_Total_Footer(18))) = 0 Then Throw_Total_Footer(18) = 0
                                Throw_Total_Footer(18) = Format(CDbl(Throw_Total_Footer(18)) + (MF9A * -1), 2)
                            ElseIf MF9Q > 0 Or MF9A > 0 Then
                                Arr(17) = CStr(Format(MF9Q, 2))
                                If Len(Trim(Throw_Total_Footer(17))) = 0 Then Throw_Total_Footer(17) = 0
                                Throw_Total_Footer(17) = Format(CDbl(Throw_Total_Footer(17)) + (MF9Q), 2)
                                Arr(18) = CStr(Format(MF9A, 2))
                                If Len(Trim(Throw_Total_Footer(18))) = 0 Then Throw_Total_Footer(18) = 0
                                Throw_Total_Footer(18) = Format(CDbl(Throw_Total_Footer(18)) + (MF9A), 2)
                            Else
                                Arr(17) = ""
                                Arr(18) = ""
                            End If
                        Else
                            If MF9A < 0 Then
                                Arr(9) = CStr(Format(MF9A * -1, 2))
                                If Len(Trim(Throw_Total_Footer(9))) = 0 Then Throw_Total_Footer(9) = 0
                                Throw_Total_Footer(9) = Format(CDbl(Throw_Total_Footer(9)) + (MF9A * -1), 2)
                            ElseIf MF9A > 0 Then
                                Arr(9) = CStr(Format(MF9A, 2))
                                If Len(Trim(Throw_Total_Footer(9))) = 0 Then Throw_Total_Footer(9) = 0
                                Throw_Total_Footer(9) = Format(CDbl(Throw_Total_Footer(9)) + (MF9A), 2)
                            Else
                                Arr(9) = ""
                            End If
                        End If


                        ' Tenth month: Arr(19) and Arr(20) in quantity mode, Arr(10) in
                        ' amount-only mode.
                        If ReportFilters(4) = "Y" Then
                            If MF10Q < 0 Or MF10A < 0 Then
                                Arr(19) = CStr(Format(MF10Q * -1, 2))
                                If Len(Trim(Throw_Total_Footer(19))) = 0 Then Throw_Total_Footer(19) = 0
                                Throw_Total_Footer(19) = Format(CDbl(Throw_Total_Footer(19)) + (MF10Q * -1), 2)
                                Arr(20) = CStr(Format(MF10A * -1, 2))
                                If Len(Trim(Throw_Total_Footer(20))) = 0 Then Throw_Total_Footer(20) = 0
                                Throw_Total_Footer(20) = Format(CDbl(Throw_Total_Footer(20)) + (MF10A * -1), 2)
                            ElseIf MF10Q > 0 Or MF10A > 0 Then
                                Arr(19) = CStr(Format(MF10Q, 2))
                                If Len(Trim(Throw_Total_Footer(19))) = 0 Then Throw_Total_Footer(19) = 0
                                Throw_Total_Footer(19) = Format(CDbl(Throw_Total_Footer(19)) + (MF10Q), 2)
                                Arr(20) = CStr(Format(MF10A, 2))
                                If Len(Trim(Throw_Total_Footer(20))) = 0 Then Throw_Total_Footer(20) = 0
                                Throw_Total_Footer(20) = Format(CDbl(Throw_Total_Footer(20)) + (MF10A), 2)
                            Else
                                Arr(19) = ""
                                Arr(20) = ""
                            End If
                        Else
                            If MF10A < 0 Then
                                Arr(10) = CStr(Format(MF10A * -1, 2))
                                If Len(Trim(Throw_Total_Footer(10))) = 0 Then Throw_Total_Footer(10) = 0
                                Throw_Total_Footer(10) = Format(CDbl(Throw_Total_Footer(10)) + (MF10A * -1), 2)
                            ElseIf MF10A > 0 Then
                                Arr(10) = CStr(Format(MF10A, 2))
                                If Len(Trim(Throw_Total_Footer(10))) = 0 Then Throw_Total_Footer(10) = 0
                                Throw_Total_Footer(10) = Format(CDbl(Throw_Total_Footer(10)) + (MF10A), 2)
                            Else
                                Arr(10) = ""
                            End If
                        End If


                        ' Eleventh month: Arr(21) and Arr(22) in quantity mode, Arr(11) in
                        ' amount-only mode.
                        If ReportFilters(4) = "Y" Then
                            If MF11Q < 0 Or MF11A < 0 Then
                                Arr(21) = CStr(Format(MF11Q * -1, 2))
                                If Len(Trim(Throw_Total_Footer(21))) = 0 Then Throw_Total_Footer(21) = 0
                                Throw_Total_Footer(21) = Format(CDbl(Throw_Total_Footer(21)) + (MF11Q * -1), 2)
                                Arr(22) = CStr(Format(MF11A * -1, 2))
                                If Len(Trim(Throw_Total_Footer(22))) = 0 Then Throw_Total_Footer(22) = 0
                                Throw_Total_Footer(22) = Format(CDbl(Throw_Total_Footer(22)) + (MF11A * -1), 2)
                            ElseIf MF11Q > 0 Or MF11A > 0 Then
                                Arr(21) = CStr(Format(MF11Q, 2))
                                If Len(Trim(Throw_Total_Footer(21))) = 0 Then Throw_Total_Footer(21) = 0
                                Throw_Total_Footer(21) = Format(CDbl(Throw_Total_Footer(21)) + (MF11Q), 2)
                                Arr(22) = CStr(Format(MF11A, 2))
                                If Len(Trim(Throw_Total_Footer(22))) = 0 Then Throw_Total_Footer(22) = 0
                                Throw_Total_Footer(22) = Format(CDbl(Throw_Total_Footer(22)) + (MF11A), 2)
                            Else
                                Arr(21) = ""
                                Arr(22) = ""
                            End If
                        Else
                            If MF11A < 0 Then
                                Arr(11) = CStr(Format(MF11A * -1, 2))
                                If Len(Trim(Throw_Total_Footer(11))) = 0 Then Throw_Total_Footer(11) = 0
                                Throw_Total_Footer(11) = Format(CDbl(Throw_Total_Footer(11)) + (MF11A * -1), 2)
                            ElseIf MF11A > 0 Then
                                Arr(11) = CStr(Format(MF11A, 2))
                                If Len(Trim(Throw_Total_Footer(11))) = 0 Then Throw_Total_Footer(11) = 0
                                Throw_Total_Footer(11) = Format(CDbl(Throw_Total_Footer(11)) + (MF11A), 2)
                            Else
                                Arr(11) = ""
                            End If
                        End If


                        ' Twelfth month: Arr(23) and Arr(24) in quantity mode, Arr(12) in
                        ' amount-only mode.
                        If ReportFilters(4) = "Y" Then
                            If MF12Q < 0 Or MF12A < 0 Then
                                Arr(23) = CStr(Format(MF12Q * -1, 2))
                                If Len(Trim(Throw_Total_Footer(23))) = 0 Then Throw_Total_Footer(23) = 0
                                Throw_Total_Footer(23) = Format(CDbl(Throw_Total_Footer(23)) + (MF12Q * -1), 2)
                                Arr(24) = CStr(Format(MF12A * -1, 2))
                                If Len(Trim(Throw_Total_Footer(24))) = 0 Then Throw_Total_Footer(24) = 0
                                Throw_Total_Footer(24) = Format(CDbl(Throw_Total_Footer(24)) + (MF12A * -1), 2)
                            ElseIf MF12Q > 0 Or MF12A > 0 Then
                                Arr(23) = CStr(Format(MF12Q, 2))
                                If Len(Trim(Throw_Total_Footer(23))) = 0 Then Throw_Total_Footer(23) = 0
                                Throw_Total_Footer(23) = Format(CDbl(Throw_Total_Footer(23)) + (MF12Q), 2)
                                Arr(24) = CStr(Format(MF12A, 2))
                                If Len(Trim(Throw_Total_Footer(24))) = 0 Then Throw_Total_Footer(24) = 0
                                Throw_Total_Footer(24) = Format(CDbl(Throw_Total_Footer(24)) + (MF12A), 2)
                            Else
                                Arr(23) = ""
                                Arr(24) = ""
                            End If
                        Else
                            If MF12A < 0 Then
                                Arr(12) = CStr(Format(MF12A * -1, 2))
                                If Len(Trim(Throw_Total_Footer(12))) = 0 Then Throw_Total_Footer(12) = 0
                                Throw_Total_Footer(12) = Format(CDbl(Throw_Total_Footer(12)) + (MF12A * -1), 2)
                            ElseIf MF12A > 0 Then
                                Arr(12) = CStr(Format(MF12A, 2))
                                If Len(Trim(Throw_Total_Footer(12))) = 0 Then Throw_Total_Footer(12) = 0
                                Throw_Total_Footer(12) = Format(CDbl(Throw_Total_Footer(12)) + (MF12A), 2)
                            Else
                                Arr(12) = ""
                            End If
                        End If


                        ' Footers 25 and 26 sum the flipped per-party totals. When a party has
                        ' months of both signs, these can differ from the sum of the month
                        ' footers.
                        If ReportFilters(4) = "Y" Then
                            If TotalQ < 0 Or TotalA < 0 Then
                                Arr(25) = CStr(Format(TotalQ * -1, 2))
                                If Len(Trim(Throw_Total_Footer(25))) = 0 Then Throw_Total_Footer(25) = 0
                                Throw_Total_Footer(25) = Format(CDbl(Throw_Total_Footer(25)) + (TotalQ * -1), 2)
                                Arr(26) = CStr(Format(TotalA * -1, 2))
                                If Len(Trim(Throw_Total_Footer(26))) = 0 Then Throw_Total_Footer(26) = 0
                                Throw_Total_Footer(26) = Format(CDbl(Throw_Total_Footer(26)) + (TotalA * -1), 2)
                            ElseIf TotalQ > 0 Or TotalA > 0 Then
                                Arr(25) = CStr(Format(TotalQ, 2))
                                If Len(Trim(Throw_Total_Footer(25))) = 0 Then Throw_Total_Footer(25) = 0
                                Throw_Total_Footer(25) = Format(CDbl(Throw_Total_Footer(25)) + (TotalQ), 2)
                                Arr(26) = CStr(Format(TotalA, 2))
                                If Len(Trim(Throw_Total_Footer(26))) = 0 Then Throw_Total_Footer(26) = 0
                                Throw_Total_Footer(26) = Format(CDbl(Throw_Total_Footer(26)) + (TotalA), 2)
                            Else
                                Arr(25) = ""
                                Arr(26) = ""
                            End If
                        Else
                            ' The amount-only total again goes to Arr(13) and footer 13.
                            If TotalA < 0 Then
                                Arr(13) = CStr(Format(TotalA * -1, 2))
                                If Len(Trim(Throw_Total_Footer(13))) = 0 Then Throw_Total_Footer(13) = 0
                                Throw_Total_Footer(13) = Format(CDbl(Throw_Total_Footer(13)) + (TotalA * -1), 2)
                            ElseIf TotalA > 0 Then
                                Arr(13) = CStr(Format(TotalA, 2))
                                If Len(Trim(Throw_Total_Footer(13))) = 0 Then Throw_Total_Footer(13) = 0
                                Throw_Total_Footer(13) = Format(CDbl(Throw_Total_Footer(13)) + (TotalA), 2)
                            Else
                                Arr(13) = ""
                            End If
                        End If


                        ' The item and tag are built exactly as in the show-all branch, so both
                        ' kinds of row look the same to whatever reads them.
                        a = New System.Windows.Forms.ListViewItem(Arr)
                        a.Tag = "onclickPartyiseTransMonthSaleAnalysis" & ";" & rs.Fields("name").Value & ";" & ReportFilters(1) & ";" & ReportFilters(2) & ";" & ReportFilters(4) & ";"

                        MastList.Items.Add(a)

                    End If
                End If

                ' Moves to the next party. Only the abort exit skips this step.
                rs.MoveNext()
            Loop
        End If

        ' Reached on every path: after the abort branch, after a finished loop and after a loop
        ' stopped early.
        tmpentercnt = True

        ' The bar is hidden whether the grid finished, stopped early or was never built. DoEvents
        ' lets the form repaint before the method returns.
        PrgressBar.Visible = False
        System.Windows.Forms.Application.DoEvents()


    End Sub

End Class
