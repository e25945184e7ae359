' Builds a monthly party sales report for one account code in a ListView, with one quantity column
' and, optionally, one amount column for each month of the chosen period, followed by total
' columns. A first grouped query lists rows for that code, one per month, unit and mastercode2,
' within the date range. For each month not yet seen, a second query sums v145 as quantity and
' v151 as amount by voucher type, and the results are added to twenty-four month accumulators.
' When the code changes, and once more after the last row, the accumulators become one list row by
' matching column headers in April-to-March order, and each value is also added into
' Throw_Total_Footer at the same column index. AppGlobals.reportAbort stops the loop when it is
' set and is set again at the finish, and the ByRef ReportReload flag together with the refresh
' check box makes a repeat call return early.
Partial Public Class SalePurchaseModule


    ''' <summary>
    ''' ReportFilters is read by position: 0 and 1 are the from and to dates, 2 is "Main",
    ''' "Alternate" or "Sub" and chooses the unit column, 3 equal to "Y" adds amount columns, and 4
    ''' is turned into a number with Val and used as the only v80 code both queries keep.
    ''' Lbl_Header2 to 4 and the footer labels are only handed to blankLabels here, while
    ''' Lbl_Header5 receives the period text.
    ''' </summary>
    Public Sub loadSalesPartyGroupWiseStandardMonthly12(ByRef LableHading As System.Windows.Forms.Label, ByRef PrgressBar As ProgressBar, _
                                              ByRef MastList As ListView, ByRef ReportFilters As ArrayList, _
                                              ByRef Throw_Total_Footer() As String, _
                                              ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, _
                                              ByRef Lbl_Footer1 As Label, _
                                              ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, _
                                              ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Const BSDate As String = CompanyDateTypeAD
        Dim ReportRowCount As Long

        ' A repeat call while the refresh box is checked and ReportReload is already True skips
        ' the rebuild. It only sets the same end-of-report flags as the normal finish and hides
        ' the progress bar. ReportReload is set True just below on every full run, so the caller
        ' has to reset it before the next refresh can rebuild the list.
        If RefreshReport.Checked And ReportReload Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            ' DoEvents lets the form process pending messages, such as repainting the hidden bar,
            ' before the method returns.
            System.Windows.Forms.Application.DoEvents()
            Exit Sub
        End If
        ReportReload = True
        LableHading.Text = "Party Wise Sales (Monthly)"


        ' Both rows and columns are removed because the column set depends on the period and
        ' filters of this run, and later code finds month columns by their header text and index.
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()

        ' blankLabels runs before this run's sums are added to Throw_Total_Footer, which later
        ' steps add to entry by entry without clearing it themselves.
        Call blankLabels(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        Dim lastgrp As String = ""
        ' LastCode holds the v80 of the previous row. A value of 0 means no row has been read yet,
        ' and both the change test in the loop and the final write after it rely on that.
        Dim LastCode As Double = 0
        Dim monthBtAddl As Integer = 0
        ' monthDiv is the next free slot in colText while month headers are built, so after the
        ' header loops it equals the number of month columns.
        Dim monthDiv As Integer = 0
        'dates filter
        Dim BetWeenDate As String = ""
        ' When the company date type equals BSDate, the between-date SQL fragment comes from
        ' BetweenDateBS, and otherwise from BetweenDateAD. Both take the from and to dates in
        ' ReportFilters(0) and (1), and the same fragment is pasted into both queries.
        If AppGlobals.Comp_CompanyDateType = BSDate Then
            BetWeenDate = BetweenDateBS(ReportFilters(0), ReportFilters(1))
        Else
            BetWeenDate = BetweenDateAD(ReportFilters(0), ReportFilters(1))
        End If
        'dates filter
        MastList.Columns.Add("Account Name", 150, HorizontalAlignment.Left)
        ' The unit column, when present, sits at index 1. This is why the row fill below moves k
        ' past it before it reaches the first month column.
        If ReportFilters(2) = "Main" Then
            MastList.Columns.Add("Main Unit", 100, HorizontalAlignment.Left)
        ElseIf ReportFilters(2) = "Alternate" Then
            MastList.Columns.Add(" Alt Unit", 100, HorizontalAlignment.Left)
        ElseIf ReportFilters(2) = "Sub" Then
            MastList.Columns.Add(" Sub Unit", 100, HorizontalAlignment.Left)
        End If
        ' colText has 25 slots. Twelve months with amounts need 24 (indices 0 to 23), so any
        ' period of at most twelve month columns fits.
        Dim colText(24) As String
        ' Months are ordered as a year running from April to March. A period that starts after
        ' March and ends before April wraps, so the third branch runs from the start month to
        ' December and then from January to the end month. The first test needs the end month
        ' above 4, so an end month of April falls through to the final branch, which also runs
        ' straight from start to end.
        If GetMonthNo(ReportFilters(0)) > 3 And GetMonthNo(ReportFilters(1)) > 4 Then       ' From month is > 3 and To Month > 4
            For monthBtAddl = GetMonthNo(ReportFilters(0)) To GetMonthNo(ReportFilters(1))
                colText(monthDiv) = GetMonthName(monthBtAddl, False) & " Qty."
                monthDiv += 1
                ' With amounts on, each month takes two adjacent slots, quantity first. For
                ' example, November to February gives November Qty., November Amt., December Qty.,
                ' December Amt., January Qty., January Amt., February Qty. and February Amt.,
                ' which leaves monthDiv at 8.
                If ReportFilters(3) = "Y" Then
                    colText(monthDiv) = GetMonthName(monthBtAddl, False) & " Amt."
                    monthDiv += 1
                End If
            Next
        ElseIf GetMonthNo(ReportFilters(0)) < 4 And GetMonthNo(ReportFilters(1)) < 4 Then       ' From month is < 4 and To Month is < 4 ; >= Jan and <= March
            For monthBtAddl = GetMonthNo(ReportFilters(0)) To GetMonthNo(ReportFilters(1))
                colText(monthDiv) = GetMonthName(monthBtAddl, False) & " Qty."
                monthDiv += 1
                If ReportFilters(3) = "Y" Then
                    colText(monthDiv) = GetMonthName(monthBtAddl, False) & " Amt."
                    monthDiv += 1
                End If
            Next
        ElseIf GetMonthNo(ReportFilters(0)) > 3 And GetMonthNo(ReportFilters(1)) < 4 Then       ' From month is > 3 and To Month is < 4 ;    (April To Dec) + Jan,Feb,March
            ' This is the wrapping case: the start month's part of the year up to December comes
            ' first, and the second loop continues from January up to the end month, so the
            ' columns follow the April-to-March order.
            For monthBtAddl = GetMonthNo(ReportFilters(0)) To 12
                colText(monthDiv) = GetMonthName(monthBtAddl, False) & " Qty."
                monthDiv += 1
                If ReportFilters(3) = "Y" Then
                    colText(monthDiv) = GetMonthName(monthBtAddl, False) & " Amt."
                    monthDiv += 1
                End If
            Next
            For monthBtAddl = 1 To GetMonthNo(ReportFilters(1))
                colText(monthDiv) = GetMonthName(monthBtAddl, False) & " Qty."
                monthDiv += 1
                If ReportFilters(3) = "Y" Then
                    colText(monthDiv) = GetMonthName(monthBtAddl, False) & " Amt."
                    monthDiv += 1
                End If
            Next
        Else

            ' The remaining combinations, such as February to May, run straight from the start
            ' month to the end month without wrapping.
            For monthBtAddl = GetMonthNo(ReportFilters(0)) To GetMonthNo(ReportFilters(1))
                colText(monthDiv) = GetMonthName(monthBtAddl, False) & " Qty."
                monthDiv += 1
                If ReportFilters(3) = "Y" Then
                    colText(monthDiv) = GetMonthName(monthBtAddl, False) & " Amt."
                    monthDiv += 1
                End If
            Next

        End If

        ' Slots that were never filled hold Nothing, which VB compares as equal to an empty
        ' string, so only the built headers become columns. They are 70 pixels wide, right aligned
        ' and kept in the order they were built.
        For item As Integer = 0 To UBound(colText)
            If colText(item) <> Nothing Then
                MastList.Columns.Add(colText(item), 70, HorizontalAlignment.Right)
            End If
        Next
        ' The total columns come last, so their indexes follow directly after the month columns,
        ' which is where k ends up after the month values of each row are filled.
        MastList.Columns.Add("Total Qty", 100, HorizontalAlignment.Right)
        If ReportFilters(3) = "Y" Then
            MastList.Columns.Add("Total Amt", 100, HorizontalAlignment.Right)
        End If

        ' k is the column cursor used while one list row is filled. It moves by one for each value
        ' written, so billStr(k) and Throw_Total_Footer(k) always refer to the column currently
        ' being filled.
        Dim k As Integer = 0
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        ' DesignGrid receives the finished column set and the report's key name. The View,
        ' GridLines and FullRowSelect settings are then assigned again after it returns.
        DesignGrid("SalesPartyGroupWiseStandardMonthly12", MastList)
        ' With a unit column, twelve months and amounts on, the columns run from 0 to 27: name 0,
        ' unit 1, months 2 to 25, Total Qty 26 and Total Amt 27, so 101 entries leave room.
        Dim billStr(100) As String


        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        ' v80 keeps the current account code as an Integer so it can be written into each row's
        ' tag.
        Dim v80 As Integer = 0
        Dim saleQty As Double = 0
        Dim saleRtnQty As Double = 0
        Dim saleTotalQty As Double = 0
        Dim saleAmt As Double = 0
        Dim saleRtnAmt As Double = 0
        Dim saleTotalAmt As Double = 0
        Dim iname As String = ""
        Dim munit As String = ""
        Dim aunit As String = ""
        Dim sunit As String = ""

        ' These two hold the row totals of quantity and amount, computed from the twelve month
        ' sums just before a row is written.
        Dim v80MonthQty As Double = 0
        Dim v80MonthAmt As Double = 0
        ' doneMonths lists the month numbers already summed for the current account, each wrapped
        ' in semicolons. After April and May, for example, it reads ";4;;5;".
        Dim doneMonths As String = ""
        'months wise sale qty,sale amt

        Dim sumSaleQtyApril As Double = 0
        ' Twenty-four accumulators, a quantity and an amount for each calendar month, hold the
        ' current account's figures. They are selected only by month number, so if a period covers
        ' the same month of two years, both fall into one pair.
        Dim sumSaleAmtApril As Double = 0
        Dim sumSaleQtyMay As Double = 0
        Dim sumSaleAmtMay As Double = 0
        Dim sumSaleQtyJune As Double = 0
        Dim sumSaleAmtJune As Double = 0
        Dim sumSaleQtyJuly As Double = 0
        Dim sumSaleAmtJuly As Double = 0
        Dim sumSaleQtyAugust As Double = 0
        Dim sumSaleAmtAugust As Double = 0
        Dim sumSaleQtySeptember As Double = 0
        Dim sumSaleAmtSeptember As Double = 0
        Dim sumSaleQtyOctober As Double = 0
        Dim sumSaleAmtOctober As Double = 0
        Dim sumSaleQtyNovember As Double = 0
        Dim sumSaleAmtNovember As Double = 0
        Dim sumSaleQtyDecember As Double = 0
        Dim sumSaleAmtDecember As Double = 0
        Dim sumSaleQtyJanuary As Double = 0
        Dim sumSaleAmtJanuary As Double = 0
        Dim sumSaleQtyFebruary As Double = 0
        Dim sumSaleAmtFebruary As Double = 0
        Dim sumSaleQtyMarch As Double = 0
        Dim sumSaleAmtMarch As Double = 0
        'months wise sale qty,sale amt

        Dim tmpmonth As Integer = GetMonthNo(ReportFilters(0))
        Dim tmpTomonth As Integer = GetMonthNo(ReportFilters(1))
        ' The header shows the from and to date strings exactly as they were passed in the
        ' filters.
        Lbl_Header5.Text = "From : " & ReportFilters(0) & " To : " & ReportFilters(1)
        Dim str As String = " select * from ( select  "
        ' When Acc_Prefer is "Acc_Model", the month is taken with the quoted-interval DatePart
        ' form and has no alias, so later code reads it as field 0. Otherwise it is aliased month
        ' and read by that name.
        If Acc_Prefer = "Acc_Model" Then
            str += "  DatePart('m',dated),"
        Else
            str += "  DatePart(M,dated) as month,"
        End If

        ' The account name and unit name come from master1 lookups on the code columns. The unit
        ' column chosen by ReportFilters(2) must also appear in the group by below, or the grouped
        ' query cannot return it.
        str += "  mastercode2,v80,(select name from master1 as m where m.code=tran2.v80 ) as iname,"
        If ReportFilters(2) = "Main" Then
            str += "  (select name from master1 as m where m.code=tran2.v4  ) as munit"
        End If
        If ReportFilters(2) = "Alternate" Then
            str += "  (select name from master1 as m where m.code=tran2.v7 ) as aunit"
        End If
        If ReportFilters(2) = "Sub" Then
            str += "  (select name from master1 as m where m.code=tran2.v10  ) as sunit"
        End If
        ' Only rows with trantype 1, vchtype 9 or 3, the v80 code from ReportFilters(4) and dates
        ' inside the period are kept. Val turns a non-numeric filter value into 0.
        str += "  from tran2 where vchtype in(9,3) and v80= " & Val(CStr(ReportFilters(4))) & " and trantype=1 and " & BetWeenDate & "  "
        ' Grouping on v80, the unit code, mastercode2 and month can return several rows for one
        ' account and month, one for each mastercode2 or unit. This is why doneMonths guards the
        ' per-month detail query.
        str += "  group by v80"
        If ReportFilters(2) = "Main" Then
            str += " ,v4"
        End If
        If ReportFilters(2) = "Alternate" Then
            str += "  ,v7"
        End If
        If ReportFilters(2) = "Sub" Then
            str += "  ,v10"
        End If
        str += " ,mastercode2,"
        If Acc_Prefer = "Acc_Model" Then
            str += " DatePart('m',dated) "
        Else
            str += " DatePart(M,dated) "
        End If
        ' The outer select only wraps the grouped rows so they can be sorted by the looked-up
        ' account name, which becomes the row order of the list.
        str += " ) as mm order by iname"
        Dim rs As New ADODB.Recordset
        rs = RE.RunSqlQueryReturn(str, 1)
        ' ReportRowCount starts at 1 so the first row already shows progress. With 4 rows, for
        ' example, the bar reads 25, 50, 75 and 100.
        ReportRowCount = 1
        Do While Not rs.EOF
            ' The loop stops at once when reportAbort is True, keeping the rows added so far.
            ' Because the normal finish sets it to True, the caller has to clear it before each
            ' run, or the loop exits on its first row.
            If AppGlobals.reportAbort = True Then Exit Sub

            ' The bar shows the share of rows read, as a percentage of the recordset's
            ' RecordCount.
            PrgressBar.Value = ReportRowCount / rs.RecordCount * 100
            ReportRowCount += 1
            ' A row whose code differs from the last one closes the previous account: its sums are
            ' written as one list row and then reset. A LastCode of 0 marks the first row, which
            ' has nothing to close.
            If LastCode <> 0 And LastCode <> rs.Fields("v80").Value Then
                ' Only entries 0 to 20 are blanked here. Higher entries are overwritten each time
                ' because every row fills the same column positions.
                billStr(0) = "" : billStr(1) = "" : billStr(2) = "" : billStr(3) = "" : billStr(4) = "" : billStr(5) = "" : billStr(6) = "" : billStr(7) = "" : billStr(8) = "" : billStr(9) = "" : billStr(10) = "" : billStr(11) = "" : billStr(12) = "" : billStr(13) = "" : billStr(14) = "" : billStr(15) = "" : billStr(16) = "" : billStr(17) = "" : billStr(18) = "" : billStr(19) = "" : billStr(20) = ""
                k = 0
                ' Column 0 holds the account name and, when a unit column exists, column 1 holds
                ' the unit name. After these steps k points at the first month column.
                billStr(k) = iname
                k += 1

                If ReportFilters(2) = "Main" Then
                    billStr(k) = munit
                    k += 1
                ElseIf ReportFilters(2) = "Alternate" Then
                    billStr(k) = aunit
                    k += 1
                ElseIf ReportFilters(2) = "Sub" Then
                    billStr(k) = sunit
                    k += 1
                End If


                ' Each pass tests the header at k against the month labels in April-to-March order
                ' and moves on at every match, so one pass fills consecutive columns only while
                ' they follow that order. For February to May with amounts, the first pass fills
                ' February and March and then stops at the April header, and the second pass fills
                ' April and May. The 25 passes are far more than needed, and later passes match
                ' nothing once k rests on Total Qty.
                For item As Integer = 0 To UBound(colText)
                    ' The test compares the header text at k with one label. The text must equal
                    ' what the header loop built, including the trailing full stop, or that
                    ' month's value is never written.
                    If MastList.Columns(k).Text = "April Qty." Then
                        billStr(k) = FormatAmount(sumSaleQtyApril, 2)
                        ' Throw_Total_Footer holds a running total for each column index as
                        ' formatted text. A blank entry becomes 0, then the entry is read back
                        ' with CDbl, the row value is added and the result is formatted again, so
                        ' FormatAmount's output must parse back as a number.
                        If Len(Trim(Throw_Total_Footer(k))) = 0 Then Throw_Total_Footer(k) = 0
                        Throw_Total_Footer(k) = FormatAmount(CDbl(Throw_Total_Footer(k)) + sumSaleQtyApril, 2)
                        k += 1
                    End If
                    ' Amount labels are only tested when amounts are on. Without them there are no
                    ' Amt. columns, and k moves from one Qty. column directly to the next.
                    If ReportFilters(3) = "Y" Then
                        If MastList.Columns(k).Text = "April Amt." Then
                            billStr(k) = FormatAmount(sumSaleAmtApril, 2)
                            If Len(Trim(Throw_Total_Footer(k))) = 0 Then Throw_Total_Footer(k) = 0
                            Throw_Total_Footer(k) = FormatAmount(CDbl(Throw_Total_Footer(k)) + sumSaleAmtApril, 2)
                            k += 1
                        End If
                    End If

                    If MastList.Columns(k).Text = "May Qty." Then
                        billStr(k) = FormatAmount(sumSaleQtyMay, 2)
                        If Len(Trim(Throw_Total_Footer(k))) = 0 Then Throw_Total_Footer(k) = 0
                        Throw_Total_Footer(k) = FormatAmount(CDbl(Throw_Total_Footer(k)) + sumSaleQtyMay, 2)
                        k += 1
                    End If
                    If ReportFilters(3) = "Y" Then
                        If MastList.Columns(k).Text = "May Amt." Then
                            billStr(k) = FormatAmount(sumSaleAmtMay, 2)
                            If Len(Trim(Throw_Total_Footer(k))) = 0 Then Throw_Total_Footer(k) = 0
                            Throw_Total_Footer(k) = FormatAmount(CDbl(Throw_Total_Footer(k)) + sumSaleAmtMay, 2)
                            k += 1
                        End If
                    End If

                    If MastList.Columns(k).Text = "June Qty." Then
                        billStr(k) = FormatAmount(sumSaleQtyJune, 2)
                        If Len(Trim(Throw_Total_Footer(k))) = 0 Then Throw_Total_Footer(k) = 0
                        Throw_Total_Footer(k) = FormatAmount(CDbl(Throw_Total_Footer(k)) + sumSaleQtyJune, 2)
                        k += 1
                    End If
                    If ReportFilters(3) = "Y" Then
                        If MastList.Columns(k).Text = "June Amt." Then
                            billStr(k) = FormatAmount(sumSaleAmtJune, 2)
                            If Len(Trim(Throw_Total_Footer(k))) = 0 Then Throw_Total_Footer(k) = 0
                            Throw_Total_Footer(k) = FormatAmount(CDbl(Throw_Total_Footer(k)) + sumSaleAmtJune, 2)
                            k += 1
                        End If
                    End If

                    If MastList.Columns(k).Text = "July Qty." Then
                        billStr(k) = FormatAmount(sumSaleQtyJuly, 2)
                        If Len(Trim(Throw_Total_Footer(k))) = 0 Then Throw_Total_Footer(k) = 0
                        Throw_Total_Footer(k) = FormatAmount(CDbl(Throw_Total_Footer(k)) + sumSaleQtyJuly, 2)
                        k += 1
                    End If
                    If ReportFilters(3) = "Y" Then
                        If MastList.Columns(k).Text = "July Amt." Then
                            billStr(k) = FormatAmount(sumSaleAmtJuly, 2)
                            If Len(Trim(Throw_Total_Footer(k))) = 0 Then Throw_Total_Footer(k) = 0
                            Throw_Total_Footer(k) = FormatAmount(CDbl(Throw_Total_Footer(k)) + sumSaleAmtJuly, 2)
                            k += 1
                        End If
                    End If

                    If MastList.Columns(k).Text = "August Qty." Then
                        billStr(k) = FormatAmount(sumSaleQtyAugust, 2)
                        If Len(Trim(Throw_Total_Footer(k))) = 0 Then Throw_Total_Footer(k) = 0
                        Throw_Total_Footer(k) = FormatAmount(CDbl(Throw_Total_Footer(k)) + sumSaleQtyAugust, 2)
                        k += 1
                    End If
                    If ReportFilters(3) = "Y" Then
                        If MastList.Columns(k).Text = "August Amt." Then
                            billStr(k) = FormatAmount(sumSaleAmtAugust, 2)
                            If Len(Trim(Throw_Total_Footer(k))) = 0 Then Throw_Total_Footer(k) = 0
                            Throw_Total_Footer(k) = FormatAmount(CDbl(Throw_Total_Footer(k)) + sumSaleAmtAugust, 2)
                            k += 1
                        End If
                    End If

                    If MastList.Columns(k).Text = "September Qty." Then
                        billStr(k) = FormatAmount(sumSaleQtySeptember, 2)
                        If Len(Trim(Throw_Total_Footer(k))) = 0 Then Throw_Total_Footer(k) = 0
                        Throw_Total_Footer(k) = FormatAmount(CDbl(Throw_Total_Footer(k)) + sumSaleQtySeptember, 2)
                        k += 1
                    End If
                    If ReportFilters(3) = "Y" Then
                        If MastList.Columns(k).Text = "September Amt." Then
                            billStr(k) = FormatAmount(sumSaleAmtSeptember, 2)
                            If Len(Trim(Throw_Total_Footer(k))) = 0 Then Throw_Total_Footer(k) = 0
                            Throw_Total_Footer(k) = FormatAmount(CDbl(Throw_Total_Footer(k)) + sumSaleAmtSeptember, 2)
                            k += 1
                        End If
                    End If

                    If MastList.Columns(k).Text = "October Qty." Then
                        billStr(k) = FormatAmount(sumSaleQtyOctober, 2)
                        If Len(Trim(Throw_Total_Footer(k))) = 0 Then Throw_Total_Footer(k) = 0
                        Throw_Total_Footer(k) = FormatAmount(CDbl(Throw_Total_Footer(k)) + sumSaleQtyOctober, 2)
                        k += 1
                    End If
                    If ReportFilters(3) = "Y" Then
                        If MastList.Columns(k).Text = "October Amt." Then
                            billStr(k) = FormatAmount(sumSaleAmtOctober, 2)
                            If Len(Trim(Throw_Total_Footer(k))) = 0 Then Throw_Total_Footer(k) = 0
                            Throw_Total_Footer(k) = FormatAmount(CDbl(Throw_Total_Footer(k)) + sumSaleAmtOctober, 2)
                            k += 1
                        End If
                    End If

                    If MastList.Columns(k).Text = "November Qty." Then
                        billStr(k) = FormatAmount(sumSaleQtyNovember, 2)
                        If Len(Trim(Throw_Total_Footer(k))) = 0 Then Throw_Total_Footer(k) = 0
                        Throw_Total_Footer(k) = FormatAmount(CDbl(Throw_Total_Footer(k)) + sumSaleQtyNovember, 2)
                        k += 1
                    End If
                    If ReportFilters(3) = "Y" Then
                        If MastList.Columns(k).Text = "November Amt." Then
                            billStr(k) = FormatAmount(sumSaleAmtNovember, 2)
                            If Len(Trim(Throw_Total_Footer(k))) = 0 Then Throw_Total_Footer(k) = 0
                            Throw_Total_Footer(k) = FormatAmount(CDbl(Throw_Total_Footer(k)) + sumSaleAmtNovember, 2)
                            k += 1
                        End If
                    End If

                    If MastList.Columns(k).Text = "December Qty." Then
                        billStr(k) = FormatAmount(sumSaleQtyDecember, 2)
                        If Len(Trim(Throw_Total_Footer(k))) = 0 Then Throw_Total_Footer(k) = 0
                        Throw_Total_Footer(k) = FormatAmount(CDbl(Throw_Total_Footer(k)) + sumSaleQtyDecember, 2)
                        k += 1
                    End If
                    If ReportFilters(3) = "Y" Then
                        If MastList.Columns(k).Text = "December Amt." Then
                            billStr(k) = FormatAmount(sumSaleAmtDecember, 2)
                            If Len(Trim(Throw_Total_Footer(k))) = 0 Then Throw_Total_Footer(k) = 0
                            Throw_Total_Footer(k) = FormatAmount(CDbl(Throw_Total_Footer(k)) + sumSaleAmtDecember, 2)
                            k += 1
                        End If
                    End If

                    If MastList.Columns(k).Text = "January Qty." Then
                        billStr(k) = FormatAmount(sumSaleQtyJanuary, 2)
                        If Len(Trim(Throw_Total_Footer(k))) = 0 Then Throw_Total_Footer(k) = 0
                        Throw_Total_Footer(k) = FormatAmount(CDbl(Throw_Total_Footer(k)) + sumSaleQtyJanuary, 2)
                        k += 1
                    End If
                    If ReportFilters(3) = "Y" Then
                        If MastList.Columns(k).Text = "January Amt." Then
                            billStr(k) = FormatAmount(sumSaleAmtJanuary, 2)
                            If Len(Trim(Throw_Total_Footer(k))) = 0 Then Throw_Total_Footer(k) = 0
                            Throw_Total_Footer(k) = FormatAmount(CDbl(Throw_Total_Footer(k)) + sumSaleAmtJanuary, 2)
                            k += 1
                        End If
                    End If

                    If MastList.Columns(k).Text = "February Qty." Then
                        billStr(k) = FormatAmount(sumSaleQtyFebruary, 2)
                        If Len(Trim(Throw_Total_Footer(k))) = 0 Then Throw_Total_Footer(k) = 0
                        Throw_Total_Footer(k) = FormatAmount(CDbl(Throw_Total_Footer(k)) + sumSaleQtyFebruary, 2)
                        k += 1
                    End If
                    If ReportFilters(3) = "Y" Then
                        If MastList.Columns(k).Text = "February Amt." Then
                            billStr(k) = FormatAmount(sumSaleAmtFebruary, 2)
                            If Len(Trim(Throw_Total_Footer(k))) = 0 Then Throw_Total_Footer(k) = 0
                            Throw_Total_Footer(k) = FormatAmount(CDbl(Throw_Total_Footer(k)) + sumSaleAmtFebruary, 2)
                            k += 1
                        End If
                    End If

                    If MastList.Columns(k).Text = "March Qty." Then
                        billStr(k) = FormatAmount(sumSaleQtyMarch, 2)
                        If Len(Trim(Throw_Total_Footer(k))) = 0 Then Throw_Total_Footer(k) = 0
                        Throw_Total_Footer(k) = FormatAmount(CDbl(Throw_Total_Footer(k)) + sumSaleQtyMarch, 2)
                        k += 1
                    End If
                    If ReportFilters(3) = "Y" Then
                        If MastList.Columns(k).Text = "March Amt." Then
                            billStr(k) = FormatAmount(sumSaleAmtMarch, 2)
                            If Len(Trim(Throw_Total_Footer(k))) = 0 Then Throw_Total_Footer(k) = 0
                            Throw_Total_Footer(k) = FormatAmount(CDbl(Throw_Total_Footer(k)) + sumSaleAmtMarch, 2)
                            k += 1
                        End If
                    End If

                Next

                ' The row totals add all twelve month sums. Months outside the period stay 0
                ' because detail sums are only fetched for months that the date-filtered first
                ' query returned.
                v80MonthQty = sumSaleQtyApril + sumSaleQtyMay + sumSaleQtyJune + sumSaleQtyJuly + sumSaleQtyAugust + sumSaleQtySeptember + sumSaleQtyOctober + sumSaleQtyNovember + sumSaleQtyDecember + sumSaleQtyJanuary + sumSaleQtyFebruary + sumSaleQtyMarch
                v80MonthAmt = sumSaleAmtApril + sumSaleAmtMay + sumSaleAmtJune + sumSaleAmtJuly + sumSaleAmtAugust + sumSaleAmtSeptember + sumSaleAmtOctober + sumSaleAmtNovember + sumSaleAmtDecember + sumSaleAmtJanuary + sumSaleAmtFebruary + sumSaleAmtMarch

                ' At this point k sits on the Total Qty column, directly after the last month
                ' column, and the Total Amt column follows when amounts are on.
                billStr(k) = FormatAmount(v80MonthQty, 2)
                If Len(Trim(Throw_Total_Footer(k))) = 0 Then Throw_Total_Footer(k) = 0
                Throw_Total_Footer(k) = FormatAmount(CDbl(Throw_Total_Footer(k)) + v80MonthQty, 2)
                k += 1

                If ReportFilters(3) = "Y" Then
                    billStr(k) = FormatAmount(v80MonthAmt, 2)

                    If Len(Trim(Throw_Total_Footer(k))) = 0 Then Throw_Total_Footer(k) = 0
                    Throw_Total_Footer(k) = FormatAmount(CDbl(Throw_Total_Footer(k)) + v80MonthAmt, 2)
                    k += 1
                End If


                Dim billLvi As New ListViewItem(billStr)
                ' The tag joins a fixed prefix, the four filter values and the account code, each
                ' followed by a semicolon. With unit "Main", amounts on and code 125, for example,
                ' it ends with ";Main;Y;125;".
                billLvi.Tag = "Party_GroupTransaction_Sales" & ";" & ReportFilters(0) & ";" & ReportFilters(1) & ";" & ReportFilters(2) & ";" & ReportFilters(3) & ";" & v80 & ";"
                MastList.Items.Add(billLvi)
                ' Everything that belongs to one account is reset, including doneMonths, so the
                ' next account's months are queried afresh and its sums start from zero.
                iname = ""
                munit = ""
                aunit = ""
                sunit = ""
                sumSaleQtyApril = 0
                sumSaleAmtApril = 0
                sumSaleQtyMay = 0
                sumSaleAmtMay = 0
                sumSaleQtyJune = 0
                sumSaleAmtJune = 0
                sumSaleQtyJuly = 0
                sumSaleAmtJuly = 0
                sumSaleQtyAugust = 0
                sumSaleAmtAugust = 0
                sumSaleQtySeptember = 0
                sumSaleAmtSeptember = 0
                sumSaleQtyOctober = 0
                sumSaleAmtOctober = 0
                sumSaleQtyNovember = 0
                sumSaleAmtNovember = 0
                sumSaleQtyDecember = 0
                sumSaleAmtDecember = 0
                sumSaleQtyJanuary = 0
                sumSaleAmtJanuary = 0
                sumSaleQtyFebruary = 0
                sumSaleAmtFebruary = 0
                sumSaleQtyMarch = 0
                sumSaleAmtMarch = 0
                v80MonthQty = 0
                v80MonthAmt = 0
                saleQty = 0
                saleRtnQty = 0
                saleTotalQty = 0
                saleAmt = 0
                saleRtnAmt = 0
                saleTotalAmt = 0
                doneMonths = ""
            End If

            ' The month totals are read once per account and month.
            Dim monthKey As String = ";" & rs.Fields(0).Value & ";"
            ' Only the first row for a given month runs the detail query. Later rows for the same
            ' account and month, such as those for another mastercode2, are skipped, so that
            ' month's sums are not added twice.
            If InStr(doneMonths, monthKey) = 0 Then
            doneMonths &= monthKey
            Dim str_2 As String

            ' Rows with vchtype 9 feed the sale sums and rows with vchtype 3 feed the return sums.
            ' v145 is summed as quantity and v151 as amount, per account and month number of the period.
            str_2 = "   select v80,sum(saleqty1) as saleqty,sum(saleReturnqty1) as saleReturnqty,sum(saleamt1) as saleamt,sum(saleReturnamt1) as saleReturnamt"
            ' The inner select produces one row per voucher, and each of its four columns is a
            ' correlated subquery on that voucher.
            str_2 += "   from (select v80,"
            ' Each subquery sums all tran2 rows that share the outer row's vchcode and have the
            ' given voucher type, code and month number. A voucher with no matching rows gives
            ' null.
            str_2 += "  (select sum(v145) from tran2 as t where t.vchcode=tran2.vchcode and vchtype=9  and v80=" & rs.Fields("v80").Value & " and "
            If Acc_Prefer = "Acc_Model" Then
                str_2 += " month(dated)=" & rs.Fields(0).Value & ""
            Else
                str_2 += " month(dated)=" & rs.Fields("month").Value & ""
            End If
            str_2 += "  )as saleqty1 ,"
            ' This subquery is the same as the one above but filters on voucher type 3, which
            ' gives the return quantity for the voucher.
            str_2 += "  (select sum(v145) from tran2 as t where t.vchcode=tran2.vchcode and vchtype=3  and v80=" & rs.Fields("v80").Value & " and"
            If Acc_Prefer = "Acc_Model" Then
                str_2 += " month(dated)=" & rs.Fields(0).Value & ""
            Else
                str_2 += " month(dated)=" & rs.Fields("month").Value & ""
            End If

            str_2 += "  )as saleReturnqty1 ,"
            ' Amounts come from v151 in the same way as quantities come from v145: one subquery
            ' for type 9 and one for type 3.
            str_2 += "   (select sum(v151) from tran2 as t where t.vchcode=tran2.vchcode and vchtype=9  and v80=" & rs.Fields("v80").Value & " and "
            If Acc_Prefer = "Acc_Model" Then
                str_2 += " month(dated)=" & rs.Fields(0).Value & ""
            Else
                str_2 += " month(dated)=" & rs.Fields("month").Value & ""
            End If

            str_2 += "   )as saleamt1 ,"
            str_2 += "   (select sum(v151) from tran2 as t where t.vchcode=tran2.vchcode and vchtype=3  and v80=" & rs.Fields("v80").Value & " and "
            If Acc_Prefer = "Acc_Model" Then
                str_2 += " month(dated)=" & rs.Fields(0).Value & ""
            Else
                str_2 += " month(dated)=" & rs.Fields("month").Value & ""
            End If

            str_2 += " )as saleReturnamt1"
            ' The outer rows limit the set of vouchers to trantype 1, types 9 or 3, this code and
            ' month, and the period's date fragment.
            str_2 += "   from tran2 where trantype=1 and vchtype in (9,3) and v80=" & rs.Fields("v80").Value & " and"
            If Acc_Prefer = "Acc_Model" Then
                str_2 += " month(dated)=" & rs.Fields(0).Value & ""
            Else
                str_2 += " month(dated)=" & rs.Fields("month").Value & ""
            End If
            ' Grouping by vchcode gives one row per voucher, so each voucher's subquery sums are
            ' counted once before the outer group by v80 adds them up across vouchers.
            str_2 += "  and " & BetWeenDate & "  group by vchcode,v80) as v "
            str_2 += "   group by v80"
            Dim rs1 As New ADODB.Recordset
            rs1 = RE.RunSqlQueryReturn(str_2, 1)
            ' Because the query keeps a single v80 and groups by it, rs1 holds at most one row,
            ' and an empty result leaves the month's sums unchanged.
            Do While Not rs1.EOF
                ' A null sum, such as a month with no returns, counts as 0.
                saleQty = 0 : saleRtnQty = 0 : saleAmt = 0 : saleRtnAmt = 0
                If Not IsDBNull(rs1.Fields("saleqty").Value) Then
                    saleQty = rs1.Fields("saleqty").Value
                End If

                If Not IsDBNull(rs1.Fields("saleReturnqty").Value) Then
                    saleRtnQty = rs1.Fields("saleReturnqty").Value
                End If
                ' The return quantity is added to the sale quantity, and the result's sign is
                ' flipped when it is added to a month below. For example, saleqty -10 and return
                ' qty 2 give saleTotalQty -8, which adds 8 to the month.
                saleTotalQty = saleQty + saleRtnQty
                If Not IsDBNull(rs1.Fields("saleamt").Value) Then
                    saleAmt = rs1.Fields("saleamt").Value
                End If

                If Not IsDBNull(rs1.Fields("saleReturnamt").Value) Then
                    saleRtnAmt = rs1.Fields("saleReturnamt").Value
                End If
                ' Amounts work the other way: the return amount is subtracted, with no sign change
                ' later. A sale of 500 and a return of 50, for example, add 450 to the month.
                saleTotalAmt = saleAmt - saleRtnAmt

                ' The month number picks the accumulator pair. The two branches differ only in
                ' reading the month as field 0 or by its alias, matching how the first query named
                ' the column. A month number outside 1 to 12 would match no branch and be dropped.
                If Acc_Prefer = "Acc_Model" Then
                    If rs.Fields(0).Value = 4 Then
                        sumSaleQtyApril += saleTotalQty * -1
                        sumSaleAmtApril += saleTotalAmt
                    ElseIf rs.Fields(0).Value = 5 Then
                        sumSaleQtyMay += saleTotalQty * -1
                        sumSaleAmtMay += saleTotalAmt
                    ElseIf rs.Fields(0).Value = 6 Then
                        sumSaleQtyJune += saleTotalQty * -1
                        sumSaleAmtJune += saleTotalAmt
                    ElseIf rs.Fields(0).Value = 7 Then
                        sumSaleQtyJuly += saleTotalQty * -1
                        sumSaleAmtJuly += saleTotalAmt
                    ElseIf rs.Fields(0).Value = 8 Then
                        sumSaleQtyAugust += saleTotalQty * -1
                        sumSaleAmtAugust += saleTotalAmt
                    ElseIf rs.Fields(0).Value = 9 Then
                        sumSaleQtySeptember += saleTotalQty * -1
                        sumSaleAmtSeptember += saleTotalAmt
                    ElseIf rs.Fields(0).Value = 10 Then
                        sumSaleQtyOctober += saleTotalQty * -1
                        sumSaleAmtOctober += saleTotalAmt
                    ElseIf rs.Fields(0).Value = 11 Then
                        sumSaleQtyNovember += saleTotalQty * -1
                        sumSaleAmtNovember += saleTotalAmt
                    ElseIf rs.Fields(0).Value = 12 Then
                        sumSaleQtyDecember += saleTotalQty * -1
                        sumSaleAmtDecember += saleTotalAmt
                    ElseIf rs.Fields(0).Value = 1 Then
                        sumSaleQtyJanuary += saleTotalQty * -1
                        sumSaleAmtJanuary += saleTotalAmt
                    ElseIf rs.Fields(0).Value = 2 Then
                        sumSaleQtyFebruary += saleTotalQty * -1
                        sumSaleAmtFebruary += saleTotalAmt
                    ElseIf rs.Fields(0).Value = 3 Then
                        sumSaleQtyMarch += saleTotalQty * -1
                        sumSaleAmtMarch += saleTotalAmt
                    End If
                Else

                    If rs.Fields("month").Value = 4 Then
                        sumSaleQtyApril += saleTotalQty * -1
                        sumSaleAmtApril += saleTotalAmt
                    ElseIf rs.Fields("month").Value = 5 Then
                        sumSaleQtyMay += saleTotalQty * -1
                        sumSaleAmtMay += saleTotalAmt
                    ElseIf rs.Fields("month").Value = 6 Then
                        sumSaleQtyJune += saleTotalQty * -1
                        sumSaleAmtJune += saleTotalAmt
                    ElseIf rs.Fields("month").Value = 7 Then
                        sumSaleQtyJuly += saleTotalQty * -1
                        sumSaleAmtJuly += saleTotalAmt
                    ElseIf rs.Fields("month").Value = 8 Then
                        sumSaleQtyAugust += saleTotalQty * -1
                        sumSaleAmtAugust += saleTotalAmt
                    ElseIf rs.Fields("month").Value = 9 Then
                        sumSaleQtySeptember += saleTotalQty * -1
                        sumSaleAmtSeptember += saleTotalAmt
                    ElseIf rs.Fields("month").Value = 10 Then
                        sumSaleQtyOctober += saleTotalQty * -1
                        sumSaleAmtOctober += saleTotalAmt
                    ElseIf rs.Fields("month").Value = 11 Then
                        sumSaleQtyNovember += saleTotalQty * -1
                        sumSaleAmtNovember += saleTotalAmt
                    ElseIf rs.Fields("month").Value = 12 Then
                        sumSaleQtyDecember += saleTotalQty * -1
                        sumSaleAmtDecember += saleTotalAmt
                    ElseIf rs.Fields("month").Value = 1 Then
                        sumSaleQtyJanuary += saleTotalQty * -1
                        sumSaleAmtJanuary += saleTotalAmt
                    ElseIf rs.Fields("month").Value = 2 Then
                        sumSaleQtyFebruary += saleTotalQty * -1
                        sumSaleAmtFebruary += saleTotalAmt
                    ElseIf rs.Fields("month").Value = 3 Then
                        sumSaleQtyMarch += saleTotalQty * -1
                        sumSaleAmtMarch += saleTotalAmt
                    End If
                End If

                rs1.MoveNext()
            Loop
            End If

            ' LastCode is updated after the month's sums are taken, so the change test on the next
            ' row compares against this row's code.
            LastCode = CDbl(rs.Fields("v80").Value)
            If Not IsDBNull(rs.Fields("v80").Value) Then
                ' The code, account name and unit name are kept from the latest row and written
                ' out when the account's row is closed.
                v80 = CInt(rs.Fields("v80").Value)
            End If
            If Not IsDBNull(rs.Fields("iname").Value) Then
                iname = rs.Fields("iname").Value
            End If
            ' Only the unit field that the query selected is read, because reading a column the
            ' query did not return would fail.
            If ReportFilters(2) = "Main" Then
                If Not IsDBNull(rs.Fields("munit").Value) Then
                    munit = rs.Fields("munit").Value
                End If
            End If

            If ReportFilters(2) = "Alternate" Then
                If Not IsDBNull(rs.Fields("aunit").Value) Then
                    aunit = rs.Fields("aunit").Value
                End If

            End If
            If ReportFilters(2) = "Sub" Then
                If Not IsDBNull(rs.Fields("sunit").Value) Then
                    sunit = rs.Fields("sunit").Value
                End If
            End If

            rs.MoveNext()
        Loop
        ' The last account is never followed by a row with another code, so it is written here
        ' after the loop. When the query returned no rows, LastCode is still 0 and no row is
        ' added. A v80 of 0 is also skipped by this test.
        If LastCode <> 0 Then
            billStr(0) = "" : billStr(1) = "" : billStr(2) = "" : billStr(3) = "" : billStr(4) = "" : billStr(5) = "" : billStr(6) = "" : billStr(7) = "" : billStr(8) = "" : billStr(9) = "" : billStr(10) = "" : billStr(11) = "" : billStr(12) = "" : billStr(13) = "" : billStr(14) = "" : billStr(15) = "" : billStr(16) = "" : billStr(17) = "" : billStr(18) = "" : billStr(19) = "" : billStr(20) = ""
            k = 0
            billStr(k) = iname
            k += 1

            If ReportFilters(2) = "Main" Then
                billStr(k) = munit
                k += 1
            ElseIf ReportFilters(2) = "Alternate" Then
                billStr(k) = aunit
                k += 1
            ElseIf ReportFilters(2) = "Sub" Then
                billStr(k) = sunit
                k += 1
            End If


            ' This is the same header-matching pass as inside the loop. With a unit column and a
            ' period of November to February with amounts, the first pass fills columns 2 to 9.
            ' The remaining passes find no match because k rests on Total Qty at index 10.
            For item As Integer = 0 To UBound(colText)
                If MastList.Columns(k).Text = "April Qty." Then
                    billStr(k) = FormatAmount(sumSaleQtyApril, 2)
                    If Len(Trim(Throw_Total_Footer(k))) = 0 Then Throw_Total_Footer(k) = 0
                    Throw_Total_Footer(k) = FormatAmount(CDbl(Throw_Total_Footer(k)) + sumSaleQtyApril, 2)
                    k += 1
                End If
                If ReportFilters(3) = "Y" Then
                    If MastList.Columns(k).Text = "April Amt." Then
                        billStr(k) = FormatAmount(sumSaleAmtApril, 2)
                        If Len(Trim(Throw_Total_Footer(k))) = 0 Then Throw_Total_Footer(k) = 0
                        Throw_Total_Footer(k) = FormatAmount(CDbl(Throw_Total_Footer(k)) + sumSaleAmtApril, 2)
                        k += 1
                    End If
                End If

                If MastList.Columns(k).Text = "May Qty." Then
                    billStr(k) = FormatAmount(sumSaleQtyMay, 2)
                    If Len(Trim(Throw_Total_Footer(k))) = 0 Then Throw_Total_Footer(k) = 0
                    Throw_Total_Footer(k) = FormatAmount(CDbl(Throw_Total_Footer(k)) + sumSaleQtyMay, 2)
                    k += 1
                End If
                If ReportFilters(3) = "Y" Then
                    If MastList.Columns(k).Text = "May Amt." Then
                        billStr(k) = FormatAmount(sumSaleAmtMay, 2)
                        If Len(Trim(Throw_Total_Footer(k))) = 0 Then Throw_Total_Footer(k) = 0
                        Throw_Total_Footer(k) = FormatAmount(CDbl(Throw_Total_Footer(k)) + sumSaleAmtMay, 2)
                        k += 1
                    End If
                End If

                If MastList.Columns(k).Text = "June Qty." Then
                    billStr(k) = FormatAmount(sumSaleQtyJune, 2)
                    If Len(Trim(Throw_Total_Footer(k))) = 0 Then Throw_Total_Footer(k) = 0
                    Throw_Total_Footer(k) = FormatAmount(CDbl(Throw_Total_Footer(k)) + sumSaleQtyJune, 2)
                    k += 1
                End If
                If ReportFilters(3) = "Y" Then
                    If MastList.Columns(k).Text = "June Amt." Then
                        billStr(k) = FormatAmount(sumSaleAmtJune, 2)
                        If Len(Trim(Throw_Total_Footer(k))) = 0 Then Throw_Total_Footer(k) = 0
                        Throw_Total_Footer(k) = FormatAmount(CDbl(Throw_Total_Footer(k)) + sumSaleAmtJune, 2)
                        k += 1
                    End If
                End If

                If MastList.Columns(k).Text = "July Qty." Then
                    billStr(k) = FormatAmount(sumSaleQtyJuly, 2)
                    If Len(Trim(Throw_Total_Footer(k))) = 0 Then Throw_Total_Footer(k) = 0
                    Throw_Total_Footer(k) = FormatAmount(CDbl(Throw_Total_Footer(k)) + sumSaleQtyJuly, 2)
                    k += 1
                End If
                If ReportFilters(3) = "Y" Then
                    If MastList.Columns(k).Text = "July Amt." Then
                        billStr(k) = FormatAmount(sumSaleAmtJuly, 2)
                        If Len(Trim(Throw_Total_Footer(k))) = 0 Then Throw_Total_Footer(k) = 0
                        Throw_Total_Footer(k) = FormatAmount(CDbl(Throw_Total_Footer(k)) + sumSaleAmtJuly, 2)
                        k += 1
                    End If
                End If

                If MastList.Columns(k).Text = "August Qty." Then
                    billStr(k) = FormatAmount(sumSaleQtyAugust, 2)
                    If Len(Trim(Throw_Total_Footer(k))) = 0 Then Throw_Total_Footer(k) = 0
                    Throw_Total_Footer(k) = FormatAmount(CDbl(Throw_Total_Footer(k)) + sumSaleQtyAugust, 2)
                    k += 1
                End If
                If ReportFilters(3) = "Y" Then
                    If MastList.Columns(k).Text = "August Amt." Then
                        billStr(k) = FormatAmount(sumSaleAmtAugust, 2)
                        If Len(Trim(Throw_Total_Footer(k))) = 0 Then Throw_Total_Footer(k) = 0
                        Throw_Total_Footer(k) = FormatAmount(CDbl(Throw_Total_Footer(k)) + sumSaleAmtAugust, 2)
                        k += 1
                    End If
                End If

                If MastList.Columns(k).Text = "September Qty." Then
                    billStr(k) = FormatAmount(sumSaleQtySeptember, 2)
                    If Len(Trim(Throw_Total_Footer(k))) = 0 Then Throw_Total_Footer(k) = 0
                    Throw_Total_Footer(k) = FormatAmount(CDbl(Throw_Total_Footer(k)) + sumSaleQtySeptember, 2)
                    k += 1
                End If
                If ReportFilters(3) = "Y" Then
                    If MastList.Columns(k).Text = "September Amt." Then
                        billStr(k) = FormatAmount(sumSaleAmtSeptember, 2)
                        If Len(Trim(Throw_Total_Footer(k))) = 0 Then Throw_Total_Footer(k) = 0
                        Throw_Total_Footer(k) = FormatAmount(CDbl(Throw_Total_Footer(k)) + sumSaleAmtSeptember, 2)
                        k += 1
                    End If
                End If

                If MastList.Columns(k).Text = "October Qty." Then
                    billStr(k) = FormatAmount(sumSaleQtyOctober, 2)
                    If Len(Trim(Throw_Total_Footer(k))) = 0 Then Throw_Total_Footer(k) = 0
                    Throw_Total_Footer(k) = FormatAmount(CDbl(Throw_Total_Footer(k)) + sumSaleQtyOctober, 2)
                    k += 1
                End If
                If ReportFilters(3) = "Y" Then
                    If MastList.Columns(k).Text = "October Amt." Then
                        billStr(k) = FormatAmount(sumSaleAmtOctober, 2)
                        If Len(Trim(Throw_Total_Footer(k))) = 0 Then Throw_Total_Footer(k) = 0
                        Throw_Total_Footer(k) = FormatAmount(CDbl(Throw_Total_Footer(k)) + sumSaleAmtOctober, 2)
                        k += 1
                    End If
                End If

                If MastList.Columns(k).Text = "November Qty." Then
                    billStr(k) = FormatAmount(sumSaleQtyNovember, 2)
                    If Len(Trim(Throw_Total_Footer(k))) = 0 Then Throw_Total_Footer(k) = 0
                    Throw_Total_Footer(k) = FormatAmount(CDbl(Throw_Total_Footer(k)) + sumSaleQtyNovember, 2)
                    k += 1
                End If
                If ReportFilters(3) = "Y" Then
                    If MastList.Columns(k).Text = "November Amt." Then
                        billStr(k) = FormatAmount(sumSaleAmtNovember, 2)
                        If Len(Trim(Throw_Total_Footer(k))) = 0 Then Throw_Total_Footer(k) = 0
                        Throw_Total_Footer(k) = FormatAmount(CDbl(Throw_Total_Footer(k)) + sumSaleAmtNovember, 2)
                        k += 1
                    End If
                End If

                If MastList.Columns(k).Text = "December Qty." Then
                    billStr(k) = FormatAmount(sumSaleQtyDecember, 2)
                    If Len(Trim(Throw_Total_Footer(k))) = 0 Then Throw_Total_Footer(k) = 0
                    Throw_Total_Footer(k) = FormatAmount(CDbl(Throw_Total_Footer(k)) + sumSaleQtyDecember, 2)
                    k += 1
                End If
                If ReportFilters(3) = "Y" Then
                    If MastList.Columns(k).Text = "December Amt." Then
                        billStr(k) = FormatAmount(sumSaleAmtDecember, 2)
                        If Len(Trim(Throw_Total_Footer(k))) = 0 Then Throw_Total_Footer(k) = 0
                        Throw_Total_Footer(k) = FormatAmount(CDbl(Throw_Total_Footer(k)) + sumSaleAmtDecember, 2)
                        k += 1
                    End If
                End If

                If MastList.Columns(k).Text = "January Qty." Then
                    billStr(k) = FormatAmount(sumSaleQtyJanuary, 2)
                    If Len(Trim(Throw_Total_Footer(k))) = 0 Then Throw_Total_Footer(k) = 0
                    Throw_Total_Footer(k) = FormatAmount(CDbl(Throw_Total_Footer(k)) + sumSaleQtyJanuary, 2)
                    k += 1
                End If
                If ReportFilters(3) = "Y" Then
                    If MastList.Columns(k).Text = "January Amt." Then
                        billStr(k) = FormatAmount(sumSaleAmtJanuary, 2)
                        If Len(Trim(Throw_Total_Footer(k))) = 0 Then Throw_Total_Footer(k) = 0
                        Throw_Total_Footer(k) = FormatAmount(CDbl(Throw_Total_Footer(k)) + sumSaleAmtJanuary, 2)
                        k += 1
                    End If
                End If

                If MastList.Columns(k).Text = "February Qty." Then
                    billStr(k) = FormatAmount(sumSaleQtyFebruary, 2)
                    If Len(Trim(Throw_Total_Footer(k))) = 0 Then Throw_Total_Footer(k) = 0
                    Throw_Total_Footer(k) = FormatAmount(CDbl(Throw_Total_Footer(k)) + sumSaleQtyFebruary, 2)
                    k += 1
                End If
                If ReportFilters(3) = "Y" Then
                    If MastList.Columns(k).Text = "February Amt." Then
                        billStr(k) = FormatAmount(sumSaleAmtFebruary, 2)
                        If Len(Trim(Throw_Total_Footer(k))) = 0 Then Throw_Total_Footer(k) = 0
                        Throw_Total_Footer(k) = FormatAmount(CDbl(Throw_Total_Footer(k)) + sumSaleAmtFebruary, 2)
                        k += 1
                    End If
                End If

                If MastList.Columns(k).Text = "March Qty." Then
                    billStr(k) = FormatAmount(sumSaleQtyMarch, 2)
                    If Len(Trim(Throw_Total_Footer(k))) = 0 Then Throw_Total_Footer(k) = 0
                    Throw_Total_Footer(k) = FormatAmount(CDbl(Throw_Total_Footer(k)) + sumSaleQtyMarch, 2)
                    k += 1
                End If
                If ReportFilters(3) = "Y" Then
                    If MastList.Columns(k).Text = "March Amt." Then
                        billStr(k) = FormatAmount(sumSaleAmtMarch, 2)
                        If Len(Trim(Throw_Total_Footer(k))) = 0 Then Throw_Total_Footer(k) = 0
                        Throw_Total_Footer(k) = FormatAmount(CDbl(Throw_Total_Footer(k)) + sumSaleAmtMarch, 2)
                        k += 1
                    End If
                End If

            Next

            ' These are the last account's row totals, built from the same twelve month sums.
            v80MonthQty = sumSaleQtyApril + sumSaleQtyMay + sumSaleQtyJune + sumSaleQtyJuly + sumSaleQtyAugust + sumSaleQtySeptember + sumSaleQtyOctober + sumSaleQtyNovember + sumSaleQtyDecember + sumSaleQtyJanuary + sumSaleQtyFebruary + sumSaleQtyMarch
            v80MonthAmt = sumSaleAmtApril + sumSaleAmtMay + sumSaleAmtJune + sumSaleAmtJuly + sumSaleAmtAugust + sumSaleAmtSeptember + sumSaleAmtOctober + sumSaleAmtNovember + sumSaleAmtDecember + sumSaleAmtJanuary + sumSaleAmtFebruary + sumSaleAmtMarch

            ' The totals go into the column after the last month column and are added to the
            ' footer entry at that index, as for every other account.
            billStr(k) = FormatAmount(v80MonthQty, 2)
            If Len(Trim(Throw_Total_Footer(k))) = 0 Then Throw_Total_Footer(k) = 0
            Throw_Total_Footer(k) = FormatAmount(CDbl(Throw_Total_Footer(k)) + v80MonthQty, 2)
            k += 1

            If ReportFilters(3) = "Y" Then
                billStr(k) = FormatAmount(v80MonthAmt, 2)

                If Len(Trim(Throw_Total_Footer(k))) = 0 Then Throw_Total_Footer(k) = 0
                Throw_Total_Footer(k) = FormatAmount(CDbl(Throw_Total_Footer(k)) + v80MonthAmt, 2)
                k += 1
            End If


            ' The last row gets the same tag layout, with v80 taken from the final row read.
            Dim billLvi As New ListViewItem(billStr)
            billLvi.Tag = "Party_GroupTransaction_Sales" & ";" & ReportFilters(0) & ";" & ReportFilters(1) & ";" & ReportFilters(2) & ";" & ReportFilters(3) & ";" & v80 & ";"
            MastList.Items.Add(billLvi)
        End If
        ' The finish sets tmpentercnt and reportAbort to True, hides the progress bar and lets
        ' pending window messages run. reportAbort stays True until the caller clears it.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        System.Windows.Forms.Application.DoEvents()
    End Sub

End Class
