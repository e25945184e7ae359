' Builds a quarterly sales summary per item group in a ListView: one row per group, with quantity
' (and optionally amount) for each quarter of the books year plus a total, while running column
' totals go into the caller's footer array. Group rows come from master1. For each group, a second
' query sums tran2 sales by calendar month, and each month is mapped to a quarter by its position
' after the company's books-from date. ReportFilters drives the run: an optional mastercode2
' filter and its name, whether zero rows are kept, and whether amount columns appear, which also
' fixes how StrArr and Throw_Total_Footer indices line up. The shared AppGlobals.reportAbort flag
' lets the group loop stop early, and a call made while RefreshReport is checked and ReportReload
' is True only raises that flag instead of rebuilding.
Option Strict Off
Option Explicit On
Imports ADODB
Imports VB = Microsoft.VisualBasic
Imports Microsoft.Win32
Imports System.Math
Partial Public Class MixReport

    ''' <summary>
    ''' All arguments are ByRef. ReportReload is written back as True, and Throw_Total_Footer
    ''' entries 1 to 10 (amount layout) or 1 to 5 (quantity-only layout) are updated in place as
    ''' running totals. ReportFilters is read directly at indices 0 to 3: 0 is the "Y"/"N" switch
    ''' for the mastercode2 filter, 1 is the name used by that filter and header, 2 set to "Y" keeps
    ''' all-zero groups, and 3 set to "Y" adds amount columns. Every entry of it is also appended to
    ''' each row's Tag.
    ''' </summary>
    Public Sub ItemwiseGrpQtrSaleAnalysis(ByRef LableHading As System.Windows.Forms.Label, ByRef PrgressBar As System.Windows.Forms.ProgressBar, ByRef MastList As System.Windows.Forms.ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As System.Windows.Forms.Label, ByRef Lbl_Header3 As System.Windows.Forms.Label, ByRef Lbl_Header4 As System.Windows.Forms.Label, ByRef Lbl_Header5 As System.Windows.Forms.Label, ByRef Lbl_Footer1 As System.Windows.Forms.Label, ByRef Lbl_Footer2 As System.Windows.Forms.Label, ByRef Lbl_Footer3 As System.Windows.Forms.Label, ByRef Lbl_Footer4 As System.Windows.Forms.Label, ByRef SelectedMaster() As String, ByRef RefreshReport As System.Windows.Forms.CheckBox, ByRef ReportReload As Boolean)
        Dim i As Long
        Dim GSTR_EXE As GALRAZO.ExecuteQuery = AppGlobals.QueryExecutor
        ' Untyped, so its slots hold Object. It has 13 slots, but only slots 0 to 11 are filled,
        ' and slot i holds the calendar month number of the i-th month of the books year.
        Dim MonthArray(12)
        ' One slot per ListView cell: slot 0 is the group name and the following slots are
        ' formatted numbers in column order.
        Dim StrArr(14) As String
        Dim FromDate As Date
        Dim Itm As System.Windows.Forms.ListViewItem
        Dim SqlStr As String
        ' Per-group accumulators, zeroed again at the start of every group so quarters never carry
        ' over between rows.
        Dim Qtr1Qty As Double, Qtr1Amt As Double
        Dim Qtr2Qty As Double, Qtr2Amt As Double
        Dim Qtr3Qty As Double, Qtr3Amt As Double
        Dim Qtr4Qty As Double, Qtr4Amt As Double
        Dim TotalQty As Double, TotalAmt As Double
        Dim Cont As Long
        Dim rs As Recordset
        Dim tmpstr As String

        ' A call made after a report is already loaded (ReportReload True) with RefreshReport
        ' checked reads no data and leaves the list rows as they are; it only raises the abort
        ' flags and hides the progress bar.
        If RefreshReport.Checked And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            ' Lets queued window messages be processed before the method falls through to the
            ' common ending below.
            System.Windows.Forms.Application.DoEvents()
        Else
            ' Set before any work, so the next call made while RefreshReport is checked takes the
            ' abort-only branch above.
            ReportReload = True
            LableHading.Text = "Item wise Sale Analysis"
            ' Items and columns are both cleared, because the column set below is added fresh on
            ' each run and would otherwise pile up after the old columns.
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()
            Call ResetDirectMenu(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

            FromDate = AppGlobals.Comp_BooksFrom
            ' Example: if the books start on 1 April, MonthArray becomes
            ' 4,5,6,7,8,9,10,11,12,1,2,3, so slots 0–2 are Qtr1 (April–June) and slots 9–11 are
            ' Qtr4 (January–March). Twelve consecutive months cover each month number exactly
            ' once, so every monthly sales row below matches exactly one slot.
            For i = 0 To 11
                MonthArray(i) = VB.DateAndTime.Month(DateAdd(DateInterval.Month, i, FromDate))
            Next

            ' The layout depends on ReportFilters(3). With "Y" there are 11 columns: name, a
            ' qty/amt pair for each of Qtr1–Qtr4, total qty and total amt. Otherwise there are 6:
            ' name, four quarter quantities and total qty. The StrArr and footer indices in both
            ' output blocks follow this order, so any change here must be mirrored there.
            MastList.Columns.Add("Item Group Name", 180, HorizontalAlignment.Left)
            MastList.Columns.Add("Qtr1 Qty.", 120, HorizontalAlignment.Right)
            If ReportFilters(3) = "Y" Then MastList.Columns.Add("Amt.", 120, HorizontalAlignment.Right)
            MastList.Columns.Add("Qtr2 Qty.", 120, HorizontalAlignment.Right)
            If ReportFilters(3) = "Y" Then MastList.Columns.Add("Amt.", 120, HorizontalAlignment.Right)
            MastList.Columns.Add("Qtr3 Qty.", 120, HorizontalAlignment.Right)
            If ReportFilters(3) = "Y" Then MastList.Columns.Add("Amt.", 120, HorizontalAlignment.Right)
            MastList.Columns.Add("Qtr4 Qty.", 120, HorizontalAlignment.Right)
            If ReportFilters(3) = "Y" Then MastList.Columns.Add("Amt.", 120, HorizontalAlignment.Right)
            MastList.Columns.Add("Total Qty", 120, HorizontalAlignment.Right)
            If ReportFilters(3) = "Y" Then MastList.Columns.Add("Total Amt", 120, HorizontalAlignment.Right)
            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True
            ' Called only after every column exists, with the report name as its key.
            Call SetListViewColumnOrder("ItemwiseGrpQtrSaleAnalysis", MastList)

            Call ResetDirectMenu(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            ' The header shows the name only when ReportFilters(0) is "Y". The SQL below applies
            ' the mastercode2 filter whenever the value is anything other than "N".
            If ReportFilters(0) = "Y" Then Lbl_Header2.Text = "MC Name : " & ReportFilters(1)
            Lbl_Header3.Text = "Quaterly"

            Qtr1Qty = 0
            Qtr1Amt = 0
            Qtr2Qty = 0
            Qtr2Amt = 0
            Qtr3Qty = 0
            Qtr3Amt = 0
            Qtr4Qty = 0
            Qtr4Amt = 0
            TotalQty = 0
            TotalAmt = 0

            Cont = 999999999999999999
            ' Each mastertype=5 row is one group: code feeds GetGroupItemCodes and nme becomes the
            ' row label. Ordering by name makes the list rows come out alphabetically.
            SqlStr = "select code , name as nme from master1 where mastertype=5 order by name "
            rs = New Recordset
            ' The empty Recordset created above is replaced by the one the executor returns.
            rs = GSTR_EXE.RunSqlQueryReturn(SqlStr, 1)

            ' i is reused as a 1-based count of groups processed, for the progress bar.
            i = 1
            Do While Not rs.EOF
                ' The flag is checked once per group, so an abort takes effect between groups.
                ' Rows already added stay in the list, and the footers keep the partial totals.
                If AppGlobals.reportAbort = True Then
                    Exit Do
                End If
                ' Example with 3 groups: 1/3*100 = 33.33 becomes 33 on implicit conversion, then
                ' 66.67 becomes 67, then 100. The body runs only when rs has a current row, so
                ' RecordCount is not zero on this line.
                PrgressBar.Value = (i / rs.RecordCount) * 100
                i = i + 1

                ' Slots 0–12 are blanked per group, so any slot this layout does not write stays
                ' empty rather than showing the previous group's value.
                StrArr(0) = ""
                StrArr(1) = ""
                StrArr(2) = ""
                StrArr(3) = ""
                StrArr(4) = ""
                StrArr(5) = ""
                StrArr(6) = ""
                StrArr(7) = ""
                StrArr(8) = ""
                StrArr(9) = ""
                StrArr(10) = ""
                StrArr(11) = ""
                StrArr(12) = ""
                Qtr1Qty = 0
                Qtr1Amt = 0
                Qtr2Qty = 0
                Qtr2Amt = 0
                Qtr3Qty = 0
                Qtr3Amt = 0
                Qtr4Qty = 0
                Qtr4Amt = 0
                TotalQty = 0
                TotalAmt = 0
                ' The code list is spliced directly into the IN (...) clause below, with -1
                ' appended as its last element, so the clause holds at least one value whatever
                ' the helper returns.
                tmpstr = GetGroupItemCodes(CStr(rs.Fields("code").Value)) & "-1"
                ' Both variants sum v145 as netqty and v3 as netamt for vchtype 3 or 9 with
                ' trantype 1, grouped by month(dated) only. Because there is no date range, the
                ' same month number from different years falls into one row and one quarter. "N"
                ' reads all mastercode2 values; any other value restricts to one code.
                If ReportFilters(0) = "N" Then
                    SqlStr = "select month(dated),sum(v145) as netqty,sum(v3) as netamt  "
                    SqlStr = SqlStr & " from tran2   where mastercode1 in (" & tmpstr & ") and vchtype in (9,3) and trantype=1 "
                    SqlStr = SqlStr & " group by month (dated) "
                Else
                    SqlStr = "select month(dated),sum(v145) as netqty,sum(v3) as netamt  "
                    ' ReportFilters(1) is resolved to a mastercode2 value with
                    ' MasterName2Code(..., 11, 0), and the result is concatenated into the SQL as
                    ' returned.
                    SqlStr = SqlStr & " from tran2   where mastercode2 = " & MasterData.MasterName2Code(CStr(ReportFilters(1)), 11, 0) & " and mastercode1 in (" & tmpstr & ") and vchtype in (9,3) and trantype=1 "
                    SqlStr = SqlStr & " group by month (dated) "
                End If

                Dim rsSale As New Recordset
                ' A new recordset is opened per group and closed as soon as its monthly rows are
                ' read.
                rsSale = GSTR_EXE.RunSqlQueryReturn(SqlStr, 1)
                ' Each row is one month number with its sums. Since the MonthArray slots are
                ' distinct, each row adds to exactly one quarter and to the totals once. Example:
                ' with April books, a row for month 7 matches MonthArray(3) and goes to Qtr2.
                Do While Not rsSale.EOF

                    ' Slots 0–2 feed Qtr1. The comparison is late-bound between the field value
                    ' and an Object slot.
                    If rsSale.Fields(0).Value = MonthArray(0) Then
                        TotalQty = TotalQty + rsSale.Fields("netqty").Value
                        TotalAmt = TotalAmt + rsSale.Fields("netamt").Value
                        Qtr1Qty = Qtr1Qty + rsSale.Fields("netqty").Value
                        Qtr1Amt = Qtr1Amt + rsSale.Fields("netamt").Value
                    End If

                    If rsSale.Fields(0).Value = MonthArray(1) Then
                        Qtr1Qty = Qtr1Qty + rsSale.Fields("netqty").Value
                        Qtr1Amt = Qtr1Amt + rsSale.Fields("netamt").Value
                        TotalQty = TotalQty + rsSale.Fields("netqty").Value
                        TotalAmt = TotalAmt + rsSale.Fields("netamt").Value
                    End If

                    If rsSale.Fields(0).Value = MonthArray(2) Then
                        Qtr1Qty = Qtr1Qty + rsSale.Fields("netqty").Value
                        Qtr1Amt = Qtr1Amt + rsSale.Fields("netamt").Value
                        TotalQty = TotalQty + rsSale.Fields("netqty").Value
                        TotalAmt = TotalAmt + rsSale.Fields("netamt").Value
                    End If


                    ' Slots 3–5 feed Qtr2.
                    If rsSale.Fields(0).Value = MonthArray(3) Then
                        Qtr2Qty = Qtr2Qty + rsSale.Fields("netqty").Value
                        Qtr2Amt = Qtr2Amt + rsSale.Fields("netamt").Value
                        TotalQty = TotalQty + rsSale.Fields("netqty").Value
                        TotalAmt = TotalAmt + rsSale.Fields("netamt").Value
                    End If

                    If rsSale.Fields(0).Value = MonthArray(4) Then
                        Qtr2Qty = Qtr2Qty + rsSale.Fields("netqty").Value
                        Qtr2Amt = Qtr2Amt + rsSale.Fields("netamt").Value
                        TotalQty = TotalQty + rsSale.Fields("netqty").Value
                        TotalAmt = TotalAmt + rsSale.Fields("netamt").Value
                    End If

                    If rsSale.Fields(0).Value = MonthArray(5) Then
                        Qtr2Qty = Qtr2Qty + rsSale.Fields("netqty").Value
                        Qtr2Amt = Qtr2Amt + rsSale.Fields("netamt").Value
                        TotalQty = TotalQty + rsSale.Fields("netqty").Value
                        TotalAmt = TotalAmt + rsSale.Fields("netamt").Value
                    End If

                    ' Slots 6–8 feed Qtr3.
                    If rsSale.Fields(0).Value = MonthArray(6) Then
                        Qtr3Qty = Qtr3Qty + rsSale.Fields("netqty").Value
                        Qtr3Amt = Qtr3Amt + rsSale.Fields("netamt").Value
                        TotalQty = TotalQty + rsSale.Fields("netqty").Value
                        TotalAmt = TotalAmt + rsSale.Fields("netamt").Value
                    End If

                    If rsSale.Fields(0).Value = MonthArray(7) Then
                        Qtr3Qty = Qtr3Qty + rsSale.Fields("netqty").Value
                        Qtr3Amt = Qtr3Amt + rsSale.Fields("netamt").Value
                        TotalQty = TotalQty + rsSale.Fields("netqty").Value
                        TotalAmt = TotalAmt + rsSale.Fields("netamt").Value
                    End If

                    If rsSale.Fields(0).Value = MonthArray(8) Then
                        Qtr3Qty = Qtr3Qty + rsSale.Fields("netqty").Value
                        Qtr3Amt = Qtr3Amt + rsSale.Fields("netamt").Value
                        TotalQty = TotalQty + rsSale.Fields("netqty").Value
                        TotalAmt = TotalAmt + rsSale.Fields("netamt").Value
                    End If


                    ' Slots 9–11 feed Qtr4.
                    If rsSale.Fields(0).Value = MonthArray(9) Then
                        Qtr4Qty = Qtr4Qty + rsSale.Fields("netqty").Value
                        Qtr4Amt = Qtr4Amt + rsSale.Fields("netamt").Value
                        TotalQty = TotalQty + rsSale.Fields("netqty").Value
                        TotalAmt = TotalAmt + rsSale.Fields("netamt").Value
                    End If

                    If rsSale.Fields(0).Value = MonthArray(10) Then
                        Qtr4Qty = Qtr4Qty + rsSale.Fields("netqty").Value
                        Qtr4Amt = Qtr4Amt + rsSale.Fields("netamt").Value
                        TotalQty = TotalQty + rsSale.Fields("netqty").Value
                        TotalAmt = TotalAmt + rsSale.Fields("netamt").Value
                    End If

                    If rsSale.Fields(0).Value = MonthArray(11) Then
                        Qtr4Qty = Qtr4Qty + rsSale.Fields("netqty").Value
                        Qtr4Amt = Qtr4Amt + rsSale.Fields("netamt").Value
                        TotalQty = TotalQty + rsSale.Fields("netqty").Value
                        TotalAmt = TotalAmt + rsSale.Fields("netamt").Value
                    End If

                    rsSale.MoveNext()
                Loop
                ' Closed before output, so only the group recordset stays open while the next
                ' group is queried.
                rsSale.Close()


                ' With ReportFilters(2) = "Y", every group gets a row, even one whose sums are all
                ' zero. The Else branch lists only groups with a nonzero total quantity or amount.
                If ReportFilters(2) = "Y" Then
                    StrArr(0) = rs.Fields("nme").Value

                    ' Amount layout sign rule: if either the quantity or the amount is negative,
                    ' both are negated together. Example: qty -5 and amt -250 display as 5 and
                    ' 250, but qty 5 with amt -100 displays as -5 and 100, so a negative figure
                    ' can still appear.
                    If ReportFilters(3) = "Y" Then
                        If Qtr1Qty < 0 Or Qtr1Amt < 0 Then
                            StrArr(1) = FormatDec((Qtr1Qty * -1), 2)
                            ' A blank footer slot is first set to 0. The String + Double addition
                            ' then converts the stored text to a number under Option Strict Off,
                            ' and the FormatDec result is stored back as text, so each footer slot
                            ' holds its running total as a string.
                            If VB.Len(VB.Trim(Throw_Total_Footer(1))) = 0 Then Throw_Total_Footer(1) = 0
                            Throw_Total_Footer(1) = FormatDec(Throw_Total_Footer(1) + CDbl((Qtr1Qty * -1)), 2)
                            StrArr(2) = FormatDec((Qtr1Amt * -1), 2)
                            If VB.Len(VB.Trim(Throw_Total_Footer(2))) = 0 Then Throw_Total_Footer(2) = 0
                            Throw_Total_Footer(2) = FormatDec(Throw_Total_Footer(2) + CDbl((Qtr1Amt * -1)), 2)
                        Else
                            StrArr(1) = FormatDec((Qtr1Qty), 2)
                            If VB.Len(VB.Trim(Throw_Total_Footer(1))) = 0 Then Throw_Total_Footer(1) = 0
                            Throw_Total_Footer(1) = FormatDec(Throw_Total_Footer(1) + CDbl((Qtr1Qty)), 2)
                            StrArr(2) = FormatDec((Qtr1Amt), 2)
                            If VB.Len(VB.Trim(Throw_Total_Footer(2))) = 0 Then Throw_Total_Footer(2) = 0
                            Throw_Total_Footer(2) = FormatDec(Throw_Total_Footer(2) + CDbl((Qtr1Amt)), 2)
                        End If
                    Else
                        ' Quantity-only layout checks just the quantity sign, so the column shows
                        ' its absolute value.
                        If Qtr1Qty < 0 Then
                            StrArr(1) = FormatDec((Qtr1Qty * -1), 2)
                            If VB.Len(VB.Trim(Throw_Total_Footer(1))) = 0 Then Throw_Total_Footer(1) = 0
                            Throw_Total_Footer(1) = FormatDec(Throw_Total_Footer(1) + CDbl((Qtr1Qty * -1)), 2)
                        Else
                            StrArr(1) = FormatDec((Qtr1Qty), 2)
                            If VB.Len(VB.Trim(Throw_Total_Footer(1))) = 0 Then Throw_Total_Footer(1) = 0
                            Throw_Total_Footer(1) = FormatDec(Throw_Total_Footer(1) + CDbl((Qtr1Qty)), 2)
                        End If
                    End If

                    ' Qtr2 uses slots 3 and 4 in the amount layout.
                    If ReportFilters(3) = "Y" Then
                        If Qtr2Qty < 0 Or Qtr2Amt < 0 Then
                            StrArr(3) = FormatDec((Qtr2Qty * -1), 2)
                            If VB.Len(VB.Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0
                            Throw_Total_Footer(3) = FormatDec(Throw_Total_Footer(3) + CDbl((Qtr2Qty * -1)), 2)
                            StrArr(4) = FormatDec((Qtr2Amt * -1), 2)
                            If VB.Len(VB.Trim(Throw_Total_Footer(4))) = 0 Then Throw_Total_Footer(4) = 0
                            Throw_Total_Footer(4) = FormatDec(Throw_Total_Footer(4) + CDbl((Qtr2Amt * -1)), 2)
                        Else
                            StrArr(3) = FormatDec((Qtr2Qty), 2)
                            If VB.Len(VB.Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0
                            Throw_Total_Footer(3) = FormatDec(Throw_Total_Footer(3) + CDbl((Qtr2Qty)), 2)
                            StrArr(4) = FormatDec((Qtr2Amt), 2)
                            If VB.Len(VB.Trim(Throw_Total_Footer(4))) = 0 Then Throw_Total_Footer(4) = 0
                            Throw_Total_Footer(4) = FormatDec(Throw_Total_Footer(4) + CDbl((Qtr2Amt)), 2)
                        End If
                    Else
                        ' In the quantity-only layout Qtr2 moves to slot 2, the slot that holds
                        ' Qtr1 amount in the amount layout, matching the 6-column header.
                        If Qtr2Qty < 0 Then
                            StrArr(2) = FormatDec((Qtr2Qty * -1), 2)
                            If VB.Len(VB.Trim(Throw_Total_Footer(2))) = 0 Then Throw_Total_Footer(2) = 0
                            Throw_Total_Footer(2) = FormatDec(Throw_Total_Footer(2) + CDbl((Qtr2Qty * -1)), 2)
                        Else
                            StrArr(2) = FormatDec((Qtr2Qty), 2)
                            If VB.Len(VB.Trim(Throw_Total_Footer(2))) = 0 Then Throw_Total_Footer(2) = 0
                            Throw_Total_Footer(2) = FormatDec(Throw_Total_Footer(2) + CDbl((Qtr2Qty)), 2)
                        End If
                    End If


                    ' Qtr3 uses slots 5 and 6 with amounts, or slot 3 without.
                    If ReportFilters(3) = "Y" Then
                        If Qtr3Qty < 0 Or Qtr3Amt < 0 Then
                            StrArr(5) = FormatDec((Qtr3Qty * -1), 2)
                            If VB.Len(VB.Trim(Throw_Total_Footer(5))) = 0 Then Throw_Total_Footer(5) = 0
                            Throw_Total_Footer(5) = FormatDec(Throw_Total_Footer(5) + CDbl((Qtr3Qty * -1)), 2)
                            StrArr(6) = FormatDec((Qtr3Amt * -1), 2)
                            If VB.Len(VB.Trim(Throw_Total_Footer(6))) = 0 Then Throw_Total_Footer(6) = 0
                            Throw_Total_Footer(6) = FormatDec(Throw_Total_Footer(6) + CDbl((Qtr3Amt * -1)), 2)
                        Else
                            StrArr(5) = FormatDec((Qtr3Qty), 2)
                            If VB.Len(VB.Trim(Throw_Total_Footer(5))) = 0 Then Throw_Total_Footer(5) = 0
                            Throw_Total_Footer(5) = FormatDec(Throw_Total_Footer(5) + CDbl((Qtr3Qty)), 2)
                            StrArr(6) = FormatDec((Qtr3Amt), 2)
                            If VB.Len(VB.Trim(Throw_Total_Footer(6))) = 0 Then Throw_Total_Footer(6) = 0
                            Throw_Total_Footer(6) = FormatDec(Throw_Total_Footer(6) + CDbl((Qtr3Amt)), 2)
                        End If
                    Else
                        If Qtr3Qty < 0 Then
                            StrArr(3) = FormatDec((Qtr3Qty * -1), 2)
                            If VB.Len(VB.Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0
                            Throw_Total_Footer(3) = FormatDec(Throw_Total_Footer(3) + CDbl((Qtr3Qty * -1)), 2)
                        Else
                            StrArr(3) = FormatDec((Qtr3Qty), 2)
                            If VB.Len(VB.Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0
                            Throw_Total_Footer(3) = FormatDec(Throw_Total_Footer(3) + CDbl((Qtr3Qty)), 2)
                        End If
                    End If

                    ' Qtr4 uses slots 7 and 8 with amounts, or slot 4 without.
                    If ReportFilters(3) = "Y" Then
                        If Qtr4Qty < 0 Or Qtr4Amt < 0 Then
                            StrArr(7) = FormatDec((Qtr4Qty * -1), 2)
                            If VB.Len(VB.Trim(Throw_Total_Footer(7))) = 0 Then Throw_Total_Footer(7) = 0
                            Throw_Total_Footer(7) = FormatDec(Throw_Total_Footer(7) + CDbl((Qtr4Qty * -1)), 2)
                            StrArr(8) = FormatDec((Qtr4Amt * -1), 2)
                            If VB.Len(VB.Trim(Throw_Total_Footer(8))) = 0 Then Throw_Total_Footer(8) = 0
                            Throw_Total_Footer(8) = FormatDec(Throw_Total_Footer(8) + CDbl((Qtr4Amt * -1)), 2)
                        Else
                            StrArr(7) = FormatDec((Qtr4Qty), 2)
                            If VB.Len(VB.Trim(Throw_Total_Footer(7))) = 0 Then Throw_Total_Footer(7) = 0
                            Throw_Total_Footer(7) = FormatDec(Throw_Total_Footer(7) + CDbl((Qtr4Qty)), 2)
                            StrArr(8) = FormatDec((Qtr4Amt), 2)
                            If VB.Len(VB.Trim(Throw_Total_Footer(8))) = 0 Then Throw_Total_Footer(8) = 0
                            Throw_Total_Footer(8) = FormatDec(Throw_Total_Footer(8) + CDbl((Qtr4Amt)), 2)
                        End If
                    Else
                        If Qtr4Qty < 0 Then
                            StrArr(4) = FormatDec((Qtr4Qty * -1), 2)
                            If VB.Len(VB.Trim(Throw_Total_Footer(4))) = 0 Then Throw_Total_Footer(4) = 0
                            Throw_Total_Footer(4) = FormatDec(Throw_Total_Footer(4) + CDbl((Qtr4Qty * -1)), 2)
                        Else
                            StrArr(4) = FormatDec((Qtr4Qty), 2)
                            If VB.Len(VB.Trim(Throw_Total_Footer(4))) = 0 Then Throw_Total_Footer(4) = 0
                            Throw_Total_Footer(4) = FormatDec(Throw_Total_Footer(4) + CDbl((Qtr4Qty)), 2)
                        End If
                    End If

                    ' The total's sign is judged from the totals alone, independently of each
                    ' quarter. Example without amounts: Qtr1Qty -10 and Qtr2Qty 4 display as 10
                    ' and 4, while the total of -6 displays as 6, so the row's columns need not
                    ' add up.
                    If ReportFilters(3) = "Y" Then
                        If TotalQty < 0 Or TotalAmt < 0 Then
                            StrArr(9) = FormatDec((TotalQty * -1), 2)
                            If VB.Len(VB.Trim(Throw_Total_Footer(9))) = 0 Then Throw_Total_Footer(9) = 0
                            Throw_Total_Footer(9) = FormatDec(Throw_Total_Footer(9) + CDbl((TotalQty * -1)), 2)

                            StrArr(10) = FormatDec((TotalAmt * -1), 2)
                            If VB.Len(VB.Trim(Throw_Total_Footer(10))) = 0 Then Throw_Total_Footer(10) = 0
                            Throw_Total_Footer(10) = FormatDec(Throw_Total_Footer(10) + CDbl((TotalAmt * -1)), 2)
                        Else
                            StrArr(9) = FormatDec((TotalQty), 2)
                            If VB.Len(VB.Trim(Throw_Total_Footer(9))) = 0 Then Throw_Total_Footer(9) = 0
                            Throw_Total_Footer(9) = FormatDec(Throw_Total_Footer(9) + CDbl((TotalQty)), 2)

                            StrArr(10) = FormatDec((TotalAmt), 2)
                            If VB.Len(VB.Trim(Throw_Total_Footer(10))) = 0 Then Throw_Total_Footer(10) = 0
                            Throw_Total_Footer(10) = FormatDec(Throw_Total_Footer(10) + CDbl((TotalAmt)), 2)
                        End If
                    Else
                        ' Total quantity sits in slot 5 in the quantity-only layout.
                        If TotalQty < 0 Then
                            StrArr(5) = FormatDec((TotalQty * -1), 2)
                            If VB.Len(VB.Trim(Throw_Total_Footer(5))) = 0 Then Throw_Total_Footer(5) = 0
                            Throw_Total_Footer(5) = FormatDec(Throw_Total_Footer(5) + CDbl((TotalQty * -1)), 2)
                        Else
                            StrArr(5) = FormatDec((TotalQty), 2)
                            If VB.Len(VB.Trim(Throw_Total_Footer(5))) = 0 Then Throw_Total_Footer(5) = 0
                            Throw_Total_Footer(5) = FormatDec(Throw_Total_Footer(5) + CDbl((TotalQty)), 2)
                        End If
                    End If

                    ' The constructor takes slot 0 as the item text and the remaining slots as
                    ' subitems. Slots beyond the added columns are not displayed.
                    Itm = New System.Windows.Forms.ListViewItem(StrArr)
                    ' The Tag reads "onclickItemwiseGrpQtrSaleAnalysis;" then the group name and
                    ' ";", then every ReportFilters entry each followed by ";". The group is
                    ' identified by its name, not its code.
                    Itm.Tag = "onclickItemwiseGrpQtrSaleAnalysis" & ";" & rs.Fields("nme").Value & ";"
                    For j As Integer = 0 To ReportFilters.Count - 1
                        Itm.Tag = Itm.Tag & ReportFilters(j) & ";"
                    Next
                    MastList.Items.Add(Itm)

                Else
                    ' Parsed as (TotalQty = 0) = False, that is TotalQty <> 0. Example: qty 5 in
                    ' Qtr1 and -5 in Qtr2, with amounts 100 and -100, gives both totals 0 and
                    ' drops the group. TotalAmt is accumulated even in the quantity-only layout,
                    ' so a group with zero quantity but a nonzero amount is still listed.
                    If TotalQty = 0 = False Or TotalAmt = 0 = False Then
                        ' This block repeats the show-all block's formatting, sign and footer
                        ' logic slot for slot, so a change to one must be copied to the other.
                        StrArr(0) = rs.Fields("nme").Value
                        If ReportFilters(3) = "Y" Then
                            If Qtr1Qty < 0 Or Qtr1Amt < 0 Then
                                StrArr(1) = FormatDec((Qtr1Qty * -1), 2)
                                If VB.Len(VB.Trim(Throw_Total_Footer(1))) = 0 Then Throw_Total_Footer(1) = 0
                                Throw_Total_Footer(1) = FormatDec(Throw_Total_Footer(1) + CDbl((Qtr1Qty * -1)), 2)
                                StrArr(2) = FormatDec((Qtr1Amt * -1), 2)
                                If VB.Len(VB.Trim(Throw_Total_Footer(2))) = 0 Then Throw_Total_Footer(2) = 0
                                Throw_Total_Footer(2) = FormatDec(Throw_Total_Footer(2) + CDbl((Qtr1Amt * -1)), 2)
                            Else
                                StrArr(1) = FormatDec((Qtr1Qty), 2)
                                If VB.Len(VB.Trim(Throw_Total_Footer(1))) = 0 Then Throw_Total_Footer(1) = 0
                                Throw_Total_Footer(1) = FormatDec(Throw_Total_Footer(1) + CDbl((Qtr1Qty)), 2)
                                StrArr(2) = FormatDec((Qtr1Amt), 2)
                                If VB.Len(VB.Trim(Throw_Total_Footer(2))) = 0 Then Throw_Total_Footer(2) = 0
                                Throw_Total_Footer(2) = FormatDec(Throw_Total_Footer(2) + CDbl((Qtr1Amt)), 2)
                            End If
                        Else
                            If Qtr1Qty < 0 Then
                                StrArr(1) = FormatDec((Qtr1Qty * -1), 2)
                                If VB.Len(VB.Trim(Throw_Total_Footer(1))) = 0 Then Throw_Total_Footer(1) = 0
                                Throw_Total_Footer(1) = FormatDec(Throw_Total_Footer(1) + CDbl((Qtr1Qty * -1)), 2)
                            Else
                                StrArr(1) = FormatDec((Qtr1Qty), 2)
                                If VB.Len(VB.Trim(Throw_Total_Footer(1))) = 0 Then Throw_Total_Footer(1) = 0
                                Throw_Total_Footer(1) = FormatDec(Throw_Total_Footer(1) + CDbl((Qtr1Qty)), 2)
                            End If
                        End If

                        If ReportFilters(3) = "Y" Then
                            If Qtr2Qty < 0 Or Qtr2Amt < 0 Then
                                StrArr(3) = FormatDec((Qtr2Qty * -1), 2)
                                If VB.Len(VB.Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0
                                Throw_Total_Footer(3) = FormatDec(Throw_Total_Footer(3) + CDbl((Qtr2Qty * -1)), 2)
                                StrArr(4) = FormatDec((Qtr2Amt * -1), 2)
                                If VB.Len(VB.Trim(Throw_Total_Footer(4))) = 0 Then Throw_Total_Footer(4) = 0
                                Throw_Total_Footer(4) = FormatDec(Throw_Total_Footer(4) + CDbl((Qtr2Amt * -1)), 2)
                            Else
                                StrArr(3) = FormatDec((Qtr2Qty), 2)
                                If VB.Len(VB.Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0
                                Throw_Total_Footer(3) = FormatDec(Throw_Total_Footer(3) + CDbl((Qtr2Qty)), 2)
                                StrArr(4) = FormatDec((Qtr2Amt), 2)
                                If VB.Len(VB.Trim(Throw_Total_Footer(4))) = 0 Then Throw_Total_Footer(4) = 0
                                Throw_Total_Footer(4) = FormatDec(Throw_Total_Footer(4) + CDbl((Qtr2Amt)), 2)
                            End If
                        Else
                            If Qtr2Qty < 0 Then
                                StrArr(2) = FormatDec((Qtr2Qty * -1), 2)
                                If VB.Len(VB.Trim(Throw_Total_Footer(2))) = 0 Then Throw_Total_Footer(2) = 0
                                Throw_Total_Footer(2) = FormatDec(Throw_Total_Footer(2) + CDbl((Qtr2Qty * -1)), 2)
                            Else
                                StrArr(2) = FormatDec((Qtr2Qty), 2)
                                If VB.Len(VB.Trim(Throw_Total_Footer(2))) = 0 Then Throw_Total_Footer(2) = 0
                                Throw_Total_Footer(2) = FormatDec(Throw_Total_Footer(2) + CDbl((Qtr2Qty)), 2)
                            End If
                        End If


                        If ReportFilters(3) = "Y" Then
                            If Qtr3Qty < 0 Or Qtr3Amt < 0 Then
                                StrArr(5) = FormatDec((Qtr3Qty * -1), 2)
                                If VB.Len(VB.Trim(Throw_Total_Footer(5))) = 0 Then Throw_Total_Footer(5) = 0
                                Throw_Total_Footer(5) = FormatDec(Throw_Total_Footer(5) + CDbl((Qtr3Qty * -1)), 2)
                                StrArr(6) = FormatDec((Qtr3Amt * -1), 2)
                                If VB.Len(VB.Trim(Throw_Total_Footer(6))) = 0 Then Throw_Total_Footer(6) = 0
                                Throw_Total_Footer(6) = FormatDec(Throw_Total_Footer(6) + CDbl((Qtr3Amt * -1)), 2)
                            Else
                                StrArr(5) = FormatDec((Qtr3Qty), 2)
                                If VB.Len(VB.Trim(Throw_Total_Footer(5))) = 0 Then Throw_Total_Footer(5) = 0
                                Throw_Total_Footer(5) = FormatDec(Throw_Total_Footer(5) + CDbl((Qtr3Qty)), 2)
                                StrArr(6) = FormatDec((Qtr3Amt), 2)
                                If VB.Len(VB.Trim(Throw_Total_Footer(6))) = 0 Then Throw_Total_Footer(6) = 0
                                Throw_Total_Footer(6) = FormatDec(Throw_Total_Footer(6) + CDbl((Qtr3Amt)), 2)
                            End If
                        Else
                            If Qtr3Qty < 0 Then
                                StrArr(3) = FormatDec((Qtr3Qty * -1), 2)
                                If VB.Len(VB.Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0
                                Throw_Total_Footer(3) = FormatDec(Throw_Total_Footer(3) + CDbl((Qtr3Qty * -1)), 2)
                            Else
                                StrArr(3) = FormatDec((Qtr3Qty), 2)
                                If VB.Len(VB.Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0
                                Throw_Total_Footer(3) = FormatDec(Throw_Total_Footer(3) + CDbl((Qtr3Qty)), 2)
                            End If
                        End If

                        If ReportFilters(3) = "Y" Then
                            If Qtr4Qty < 0 Or Qtr4Amt < 0 Then
                                StrArr(7) = FormatDec((Qtr4Qty * -1), 2)
                                If VB.Len(VB.Trim(Throw_Total_Footer(7))) = 0 Then Throw_Total_Footer(7) = 0
                                Throw_Total_Footer(7) = FormatDec(Throw_Total_Footer(7) + CDbl((Qtr4Qty * -1)), 2)
                                StrArr(8) = FormatDec((Qtr4Amt * -1), 2)
                                If VB.Len(VB.Trim(Throw_Total_Footer(8))) = 0 Then Throw_Total_Footer(8) = 0
                                Throw_Total_Footer(8) = FormatDec(Throw_Total_Footer(8) + CDbl((Qtr4Amt * -1)), 2)
                            Else
                                StrArr(7) = FormatDec((Qtr4Qty), 2)
                                If VB.Len(VB.Trim(Throw_Total_Footer(7))) = 0 Then Throw_Total_Footer(7) = 0
                                Throw_Total_Footer(7) = FormatDec(Throw_Total_Footer(7) + CDbl((Qtr4Qty)), 2)
                                StrArr(8) = FormatDec((Qtr4Amt), 2)
                                If VB.Len(VB.Trim(Throw_Total_Footer(8))) = 0 Then Throw_Total_Footer(8) = 0
                                Throw_Total_Footer(8) = FormatDec(Throw_Total_Footer(8) + CDbl((Qtr4Amt)), 2)
                            End If
                        Else
                            If Qtr4Qty < 0 Then
                                StrArr(4) = FormatDec((Qtr4Qty * -1), 2)
                                If VB.Len(VB.Trim(Throw_Total_Footer(4))) = 0 Then Throw_Total_Footer(4) = 0
                                Throw_Total_Footer(4) = FormatDec(Throw_Total_Footer(4) + CDbl((Qtr4Qty * -1)), 2)
                            Else
                                StrArr(4) = FormatDec((Qtr4Qty), 2)
                                If VB.Len(VB.Trim(Throw_Total_Footer(4))) = 0 Then Throw_Total_Footer(4) = 0
                                Throw_Total_Footer(4) = FormatDec(Throw_Total_Footer(4) + CDbl((Qtr4Qty)), 2)
                            End If
                        End If

                        If ReportFilters(3) = "Y" Then
                            If TotalQty < 0 Or TotalAmt < 0 Then
                                StrArr(9) = FormatDec((TotalQty * -1), 2)
                                If VB.Len(VB.Trim(Throw_Total_Footer(9))) = 0 Then Throw_Total_Footer(9) = 0
                                Throw_Total_Footer(9) = FormatDec(Throw_Total_Footer(9) + CDbl((TotalQty * -1)), 2)

                                StrArr(10) = FormatDec((TotalAmt * -1), 2)
                                If VB.Len(VB.Trim(Throw_Total_Footer(10))) = 0 Then Throw_Total_Footer(10) = 0
                                Throw_Total_Footer(10) = FormatDec(Throw_Total_Footer(10) + CDbl((TotalAmt * -1)), 2)
                            Else
                                StrArr(9) = FormatDec((TotalQty), 2)
                                If VB.Len(VB.Trim(Throw_Total_Footer(9))) = 0 Then Throw_Total_Footer(9) = 0
                                Throw_Total_Footer(9) = FormatDec(Throw_Total_Footer(9) + CDbl((TotalQty)), 2)

                                StrArr(10) = FormatDec((TotalAmt), 2)
                                If VB.Len(VB.Trim(Throw_Total_Footer(10))) = 0 Then Throw_Total_Footer(10) = 0
                                Throw_Total_Footer(10) = FormatDec(Throw_Total_Footer(10) + CDbl((TotalAmt)), 2)
                            End If
                        Else
                            If TotalQty < 0 Then
                                StrArr(5) = FormatDec((TotalQty * -1), 2)
                                If VB.Len(VB.Trim(Throw_Total_Footer(5))) = 0 Then Throw_Total_Footer(5) = 0
                                Throw_Total_Footer(5) = FormatDec(Throw_Total_Footer(5) + CDbl((TotalQty * -1)), 2)
                            Else
                                StrArr(5) = FormatDec((TotalQty), 2)
                                If VB.Len(VB.Trim(Throw_Total_Footer(5))) = 0 Then Throw_Total_Footer(5) = 0
                                Throw_Total_Footer(5) = FormatDec(Throw_Total_Footer(5) + CDbl((TotalQty)), 2)
                            End If
                        End If

                        ' Same Tag format as the show-all branch.
                        Itm = New System.Windows.Forms.ListViewItem(StrArr)
                        Itm.Tag = "onclickItemwiseGrpQtrSaleAnalysis" & ";" & rs.Fields("nme").Value & ";"
                        For j As Integer = 0 To ReportFilters.Count - 1
                            Itm.Tag = Itm.Tag & ReportFilters(j) & ";"
                        Next
                        MastList.Items.Add(Itm)
                    End If
                End If
                ' Advances after both branches, including groups that were filtered out.
                rs.MoveNext()
            Loop
        End If

        ' Both paths end here. Because reportAbort is left True, the group loop of any later run
        ' stops at its first check unless the flag is set False before that run.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        System.Windows.Forms.Application.DoEvents()
    End Sub
End Class
