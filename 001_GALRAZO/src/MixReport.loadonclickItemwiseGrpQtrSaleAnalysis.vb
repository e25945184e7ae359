' Builds a quarterly, item-wise sales grid for one item group in the supplied ListView, and adds
' each column's values into the caller's footer array. The financial year start in
' AppGlobals.Comp_BooksFrom becomes twelve month numbers. These split the monthly sums returned
' for each item into four quarters and a year total. ReportFilters holds: (0) the group name, (1)
' and (2) an optional second-master filter flag and name, (3) whether items without sales are
' listed, and (4) whether amount columns are shown. ReportReload and RefreshReport together let a
' call leave an already built grid untouched, and both paths end by setting the shared AppGlobals
' flags and hiding the progress bar.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports ADODB
Partial Public Class MixReport

    ''' <summary>
    ''' Every argument is ByRef, so the caller sees the filled ListView, the running footer totals
    ''' in Throw_Total_Footer and the updated ReportReload flag. Throw_Total_Footer must have at
    ''' least twelve entries, indexed like the grid columns, because amount mode writes up to index
    ''' 11. SelectedMaster is not read in this method.
    ''' </summary>
    Public Sub loadonclickItemwiseGrpQtrSaleAnalysis(ByRef LableHading As System.Windows.Forms.Label, ByRef PrgressBar As System.Windows.Forms.ProgressBar, ByRef MastList As System.Windows.Forms.ListView, _
   ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer As String(), ByRef Lbl_Header2 As System.Windows.Forms.Label, ByRef Lbl_Header3 As System.Windows.Forms.Label, ByRef Lbl_Header4 As System.Windows.Forms.Label, _
   ByRef Lbl_Header5 As System.Windows.Forms.Label, ByRef Lbl_Footer1 As System.Windows.Forms.Label, ByRef Lbl_Footer2 As System.Windows.Forms.Label, ByRef Lbl_Footer3 As System.Windows.Forms.Label, ByRef Lbl_Footer4 As System.Windows.Forms.Label, ByRef SelectedMaster() As String, ByRef RefreshReport As System.Windows.Forms.CheckBox, ByRef ReportReload As Boolean)
        Dim MastItems As System.Windows.Forms.ListViewItem
        Dim MastFlds() As String
        Dim qrystr As String
        Dim qrystr2 As String
        Dim readv As ADODB.Recordset
        ' Per-quarter and year quantity and amount sums for the item being processed. They are
        ' reset before each item, so no value carries from one row into the next.
        Dim q1qty, q1amt, q2qty, q2amt, q3qty, q3amt, q4qty, q4amt, tqty, tamt As Double
        Dim transreadrec As ADODB.Recordset

        ' With the refresh box ticked and a report already built, nothing is rebuilt. Only the
        ' closing steps at the end of the method run, and the grid keeps its current rows and
        ' footer.
        If RefreshReport.Checked And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            System.Windows.Forms.Application.DoEvents()
        Else

            ' Set before the build starts, so a later call with RefreshReport ticked takes the
            ' skip branch above instead of rebuilding.
            ReportReload = True
            LableHading.Text = "Item wise Sale Analysis"
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()
            clearFormHeader(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            ' Only indexes 0 to 11 of Qtrmonths are filled and read. The array is Object, so the
            ' month comparisons later are late-bound under Option Strict Off.
            Dim QtrAr(12), Qtrmonths(12) As Object
            Dim i As Integer
            Dim FinBegins As Date = AppGlobals.Comp_BooksFrom

            ' Qtrmonths(i) is the calendar month number of the i-th month of the financial year.
            ' With books from 1 April it holds 4, 5, 6, ... 12, 1, 2, 3, so indexes 0-2 are
            ' quarter 1 (Apr-Jun) and 9-11 are quarter 4 (Jan-Mar). DateAdd rolls past December
            ' into the next year, so every entry stays within 1 to 12 and all twelve are distinct.
            For i = 0 To 11
                Qtrmonths(i) = VB.DateAndTime.Month(VB.DateAndTime.DateAdd(VB.DateInterval.Month, i, FinBegins))
            Next i

            ' The layout depends on filter 4. With amounts the columns are Name, Unit, a Qty/Amt
            ' pair for each quarter and for the total (indexes 0-11). Without amounts they are
            ' Name, Unit, Q1-Q4 Qty and Total Qty (indexes 0-6). The fill code below writes
            ' MastFlds and Throw_Total_Footer at these same indexes.
            MastList.Columns.Add("Item Name", 330, HorizontalAlignment.Left)
            MastList.Columns.Add("Unit", 120, HorizontalAlignment.Left)
            MastList.Columns.Add("Qtr1 Qty.", 150, HorizontalAlignment.Right)
            ' Filter 4 is compared with "Y" as text. Any other value, such as "N" or blank, gives
            ' the quantity-only layout, and the fill code makes the same test so the two stay
            ' aligned.
            If ReportFilters(4) = "Y" Then
                MastList.Columns.Add("Amt.", 150, HorizontalAlignment.Right)
            End If
            MastList.Columns.Add("Qtr2 Qty.", 150, HorizontalAlignment.Right)
            If ReportFilters(4) = "Y" Then
                MastList.Columns.Add("Amt.", 150, HorizontalAlignment.Right)
            End If
            MastList.Columns.Add("Qtr3 Qty.", 150, HorizontalAlignment.Right)
            If ReportFilters(4) = "Y" Then
                MastList.Columns.Add("Amt.", 150, HorizontalAlignment.Right)
            End If
            MastList.Columns.Add("Qtr4 Qty.", 150, HorizontalAlignment.Right)
            If ReportFilters(4) = "Y" Then
                MastList.Columns.Add("Amt.", 150, HorizontalAlignment.Right)
            End If
            MastList.Columns.Add("Total Qty", 150, HorizontalAlignment.Right)
            If ReportFilters(4) = "Y" Then
                MastList.Columns.Add("Total Amt", 150, HorizontalAlignment.Right)
            End If

            ' Details view is what makes the added columns visible. Full-row select lets a click
            ' anywhere on a row select it.
            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True
            ' Called only after every column has been added, so the settings stored under this
            ' report key are applied to the complete column set.
            ApplyColumnSettings("onclickItemwiseGrpQtrSaleAnalysis", MastList)

            ' Fifteen slots cover the widest layout of twelve columns. Slots past the last column
            ' are left as empty strings.
            ReDim MastFlds(14)

            ' The second clear runs after the columns are built and before the header labels are
            ' written, so the labels set next are the ones that remain on screen.
            clearFormHeader(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

            ' ReportFilters(0) is shown here as text and is also turned into a group code for the
            ' item query below.
            Lbl_Header2.Text = "Item Group Name : " & ReportFilters(0)
            Lbl_Header3.Text = "Quaterly"

            ' Filter 1 = "Y" limits every transaction query to the master named in filter 2, so
            ' that name is shown as an extra header line.
            If ReportFilters(1) = "Y" Then
                Lbl_Header4.Text = "MC Name : " & ReportFilters(2)
            End If

            tqty = 0
            tamt = 0
            q1qty = 0
            q2qty = 0
            q3qty = 0
            q4qty = 0
            q1amt = 0
            q2amt = 0
            q3amt = 0
            q4amt = 0
            Dim stno As Long = 999999999999999999
            ' Items are masters of type 6 whose parentgrp is the code of the group in filter 0
            ' (MasterName2Code with type 5). The unit is the name of the master whose code equals
            ' the item's v1. Ordering by name gives the grid's row order.
            qrystr = "select code,name,(select m.name from master1 as m where m.code = master1.v1) as unit  from master1 where parentgrp = " & MasterData.MasterName2Code(ReportFilters(0), 5, 0) & " and mastertype=6 order by name "

            readv = New ADODB.Recordset
            ' The empty Recordset created first is replaced by the one RunSqlQueryReturn returns.
            readv = QueryExecutor.RunSqlQueryReturn(qrystr, 1)
            ' ProgressCounter is not declared in this method. It restarts at 1 for each build so
            ' that the bar reaches 100 on the last item.
            ProgressCounter = 1
            Do While readv.EOF = False
                ' AppGlobals.reportAbort is checked before each item. Once it is set, the loop
                ' stops, and the rows and footer sums added so far stay in place.
                If AppGlobals.reportAbort Then
                    Exit Do
                End If
                ' The ratio is a Double assigned to an Integer property, which under Option Strict
                ' Off rounds it. With 3 items the bar shows 33, 67 and 100.
                PrgressBar.Value = ProgressCounter / readv.RecordCount * 100
                ProgressCounter = ProgressCounter + 1
                ' Every slot is blanked for each item, so the row built from this array holds only
                ' this item's values and blanks for unused slots.
                MastFlds(0) = ""
                MastFlds(1) = ""
                MastFlds(2) = ""
                MastFlds(3) = ""
                MastFlds(4) = ""
                MastFlds(5) = ""
                MastFlds(6) = ""
                MastFlds(7) = ""
                MastFlds(8) = ""
                MastFlds(9) = ""
                MastFlds(10) = ""
                MastFlds(11) = ""
                MastFlds(12) = ""
                MastFlds(13) = ""
                MastFlds(14) = ""

                ' The per-item sums restart at zero. The report-wide totals are kept only in
                ' Throw_Total_Footer.
                tqty = 0
                tamt = 0
                q1qty = 0
                q2qty = 0
                q3qty = 0
                q4qty = 0
                q1amt = 0
                q2amt = 0
                q3amt = 0
                q4amt = 0

                ' Both query forms sum v145 as quantity and v3 as amount, grouped by calendar
                ' month, for this item only, with vchtype 3 or 9 and trantype 1. There is no date
                ' range, so each result row covers all transactions dated in that month number,
                ' whatever the year. The Else form also requires mastercode2 to equal the code of
                ' the master named in filter 2 (MasterName2Code with type 11).
                If ReportFilters(1) = "N" Then

                    qrystr2 = "select month(dated),sum(v145) as netqty,sum(v3) as netamt  "

                    qrystr2 = qrystr2 & " from tran2   where mastercode1 in (" & readv!code.Value & ") and vchtype in (9,3) and trantype=1 "

                    qrystr2 = qrystr2 & " group by month (dated) "

                Else
                    qrystr2 = "select month(dated),sum(v145) as netqty,sum(v3) as netamt  "

                    qrystr2 = qrystr2 & " from tran2   where mastercode2 = " & MasterData.MasterName2Code(ReportFilters(2), 11, 0) & " and mastercode1 in (" & readv!code.Value & ") and vchtype in (9,3) and trantype=1 "

                    qrystr2 = qrystr2 & " group by month (dated) "

                End If

                transreadrec = New ADODB.Recordset
                ' At most twelve rows come back, one for each month number that has matching
                ' transactions. Months without transactions are absent, and their quarters stay at
                ' zero.
                transreadrec = QueryExecutor.RunSqlQueryReturn(qrystr2, 1)
                Do While transreadrec.EOF = False

                    ' Column 0 is the month number. Each row is tested against all twelve
                    ' Qtrmonths entries. Because those entries are distinct, exactly one test
                    ' matches, and the row's sums go to one quarter and to the year total. Example
                    ' with books from April: month 5 matches Qtrmonths(1) and goes to q1, while
                    ' month 2 matches Qtrmonths(10) and goes to q4.
                    If transreadrec(0).Value = Qtrmonths(0) Then
                        tqty = tqty + transreadrec!netqty.Value
                        tamt = tamt + transreadrec!netamt.Value

                        q1qty = q1qty + transreadrec!netqty.Value
                        q1amt = q1amt + transreadrec!netamt.Value
                    End If

                    ' The order of the two additions does not matter. Each matching row adds its
                    ' sums both to its quarter and to tqty/tamt, so the year total always equals
                    ' the four quarters added together.
                    If transreadrec(0).Value = Qtrmonths(1) Then
                        q1qty = q1qty + transreadrec!netqty.Value
                        q1amt = q1amt + transreadrec!netamt.Value

                        tqty = tqty + transreadrec!netqty.Value
                        tamt = tamt + transreadrec!netamt.Value
                    End If

                    If transreadrec(0).Value = Qtrmonths(2) Then
                        q1qty = q1qty + transreadrec!netqty.Value
                        q1amt = q1amt + transreadrec!netamt.Value

                        tqty = tqty + transreadrec!netqty.Value
                        tamt = tamt + transreadrec!netamt.Value
                    End If

                    ' Indexes 3-5 are the fourth to sixth months of the year, and they feed
                    ' quarter 2.
                    If transreadrec(0).Value = Qtrmonths(3) Then
                        q2qty = q2qty + transreadrec!netqty.Value
                        q2amt = q2amt + transreadrec!netamt.Value

                        tqty = tqty + transreadrec!netqty.Value
                        tamt = tamt + transreadrec!netamt.Value
                    End If

                    If transreadrec(0).Value = Qtrmonths(4) Then
                        q2qty = q2qty + transreadrec!netqty.Value
                        q2amt = q2amt + transreadrec!netamt.Value

                        tqty = tqty + transreadrec!netqty.Value
                        tamt = tamt + transreadrec!netamt.Value
                    End If

                    If transreadrec(0).Value = Qtrmonths(5) Then
                        q2qty = q2qty + transreadrec!netqty.Value
                        q2amt = q2amt + transreadrec!netamt.Value

                        tqty = tqty + transreadrec!netqty.Value
                        tamt = tamt + transreadrec!netamt.Value
                    End If

                    ' Indexes 6-8 feed quarter 3.
                    If transreadrec(0).Value = Qtrmonths(6) Then
                        q3qty = q3qty + transreadrec!netqty.Value
                        q3amt = q3amt + transreadrec!netamt.Value

                        tqty = tqty + transreadrec!netqty.Value
                        tamt = tamt + transreadrec!netamt.Value
                    End If

                    If transreadrec(0).Value = Qtrmonths(7) Then
                        q3qty = q3qty + transreadrec!netqty.Value
                        q3amt = q3amt + transreadrec!netamt.Value

                        tqty = tqty + transreadrec!netqty.Value
                        tamt = tamt + transreadrec!netamt.Value
                    End If

                    If transreadrec(0).Value = Qtrmonths(8) Then
                        q3qty = q3qty + transreadrec!netqty.Value
                        q3amt = q3amt + transreadrec!netamt.Value

                        tqty = tqty + transreadrec!netqty.Value
                        tamt = tamt + transreadrec!netamt.Value
                    End If

                    ' Indexes 9-11 are the last three months of the year, and they feed quarter 4.
                    If transreadrec(0).Value = Qtrmonths(9) Then
                        q4qty = q4qty + transreadrec!netqty.Value
                        q4amt = q4amt + transreadrec!netamt.Value

                        tqty = tqty + transreadrec!netqty.Value
                        tamt = tamt + transreadrec!netamt.Value
                    End If

                    If transreadrec(0).Value = Qtrmonths(10) Then
                        q4qty = q4qty + transreadrec!netqty.Value
                        q4amt = q4amt + transreadrec!netamt.Value

                        tqty = tqty + transreadrec!netqty.Value
                        tamt = tamt + transreadrec!netamt.Value
                    End If

                    If transreadrec(0).Value = Qtrmonths(11) Then
                        q4qty = q4qty + transreadrec!netqty.Value
                        q4amt = q4amt + transreadrec!netamt.Value

                        tqty = tqty + transreadrec!netqty.Value
                        tamt = tamt + transreadrec!netamt.Value
                    End If

                    transreadrec.MoveNext()
                Loop
                ' The month recordset is closed for each item, and a new one is opened on the next
                ' pass.
                transreadrec.Close()

                ' Filter 3 = "Y" lists every item in the group, including items with no sales. The
                ' Else branch adds a row only when the year quantity or amount is non-zero. Both
                ' branches fill the same columns with the same code, so any change to one copy
                ' must be repeated in the other.
                If ReportFilters(3) = "Y" Then
                    MastFlds(0) = readv!name.Value
                    MastFlds(1) = readv!unit.Value
                    ' With amounts shown, a negative quantity or a negative amount flips the sign
                    ' of both values. Example: q1qty = -5 and q1amt = 200 give 5 in column 2 and
                    ' -200 in column 3, and these flipped values are also what the footer adds.
                    If ReportFilters(4) = "Y" Then
                        If q1qty < 0 Or q1amt < 0 Then
                            MastFlds(2) = numberformat(q1qty * -1, 2)
                            ' Footer entries are strings. A blank entry is seeded with 0, so the
                            ' addition below starts from a number. Under Option Strict Off the
                            ' stored text is converted back to a number, the quarter value is
                            ' added, and the result goes through numberformat with 2 decimals
                            ' again. Example: a stored 10.5 plus 4.25 sends 14.75 to numberformat.
                            If Len(Trim(Throw_Total_Footer(2))) = 0 Then
                                Throw_Total_Footer(2) = 0
                            End If
                            Throw_Total_Footer(2) = numberformat(Throw_Total_Footer(2) + (q1qty * -1), 2)

                            MastFlds(3) = numberformat(q1amt * -1, 2)
                            If Len(Trim(Throw_Total_Footer(3))) = 0 Then
                                Throw_Total_Footer(3) = 0
                            End If
                            Throw_Total_Footer(3) = numberformat(Throw_Total_Footer(3) + (q1amt * -1), 2)
                        Else
                            MastFlds(2) = numberformat(q1qty, 2)
                            If Len(Trim(Throw_Total_Footer(2))) = 0 Then
                                Throw_Total_Footer(2) = 0
                            End If
                            Throw_Total_Footer(2) = numberformat(Throw_Total_Footer(2) + (q1qty), 2)

                            MastFlds(3) = numberformat(q1amt, 2)
                            If Len(Trim(Throw_Total_Footer(3))) = 0 Then
                                Throw_Total_Footer(3) = 0
                            End If
                            Throw_Total_Footer(3) = numberformat(Throw_Total_Footer(3) + (q1amt), 2)
                        End If
                    Else
                        ' Without amounts only the quantity is tested. A negative quantity is
                        ' shown and totalled as its positive value, so -3 becomes 3, and a zero or
                        ' positive quantity is used as it is.
                        If q1qty < 0 Then
                            MastFlds(2) = numberformat(q1qty * -1, 2)
                            If Len(Trim(Throw_Total_Footer(2))) = 0 Then
                                Throw_Total_Footer(2) = 0
                            End If
                            Throw_Total_Footer(2) = numberformat(Throw_Total_Footer(2) + (q1qty * -1), 2)
                        Else
                            MastFlds(2) = numberformat(q1qty, 2)
                            If Len(Trim(Throw_Total_Footer(2))) = 0 Then
                                Throw_Total_Footer(2) = 0
                            End If
                            Throw_Total_Footer(2) = numberformat(Throw_Total_Footer(2) + (q1qty), 2)
                        End If

                    End If

                    ' Quarter 2 goes to columns 4 and 5 when amounts are shown, but to column 3
                    ' when only quantities are shown. The footer index moves in the same way.
                    If ReportFilters(4) = "Y" Then
                        If q2qty < 0 Or q2amt < 0 Then
                            MastFlds(4) = numberformat(q2qty * -1, 2)
                            If Len(Trim(Throw_Total_Footer(4))) = 0 Then
                                Throw_Total_Footer(4) = 0
                            End If
                            Throw_Total_Footer(4) = numberformat(Throw_Total_Footer(4) + (q2qty * -1), 2)

                            MastFlds(5) = numberformat(q2amt * -1, 2)
                            If Len(Trim(Throw_Total_Footer(5))) = 0 Then
                                Throw_Total_Footer(5) = 0
                            End If
                            Throw_Total_Footer(5) = numberformat(Throw_Total_Footer(5) + (q2amt * -1), 2)
                        Else
                            MastFlds(4) = numberformat(q2qty, 2)
                            If Len(Trim(Throw_Total_Footer(4))) = 0 Then
                                Throw_Total_Footer(4) = 0
                            End If
                            Throw_Total_Footer(4) = numberformat(Throw_Total_Footer(4) + (q2qty), 2)

                            MastFlds(5) = numberformat(q2amt, 2)
                            If Len(Trim(Throw_Total_Footer(5))) = 0 Then
                                Throw_Total_Footer(5) = 0
                            End If
                            Throw_Total_Footer(5) = numberformat(Throw_Total_Footer(5) + (q2amt), 2)
                        End If
                    Else
                        ' Quantity-only layout: quarter 2 takes index 3, the slot that holds
                        ' quarter 1's amount in the other layout.
                        If q2qty < 0 Then
                            MastFlds(3) = numberformat(q2qty * -1, 2)
                            If Len(Trim(Throw_Total_Footer(3))) = 0 Then
                                Throw_Total_Footer(3) = 0
                            End If
                            Throw_Total_Footer(3) = numberformat(Throw_Total_Footer(3) + (q2qty * -1), 2)
                        Else
                            MastFlds(3) = numberformat(q2qty, 2)
                            If Len(Trim(Throw_Total_Footer(3))) = 0 Then
                                Throw_Total_Footer(3) = 0
                            End If
                            Throw_Total_Footer(3) = numberformat(Throw_Total_Footer(3) + (q2qty), 2)
                        End If
                    End If


                    ' Quarter 3 uses columns 6 and 7 with amounts, and column 4 without.
                    If ReportFilters(4) = "Y" Then
                        If q3qty < 0 Or q3amt < 0 Then
                            MastFlds(6) = numberformat(q3qty * -1, 2)
                            If Len(Trim(Throw_Total_Footer(6))) = 0 Then
                                Throw_Total_Footer(6) = 0
                            End If
                            Throw_Total_Footer(6) = numberformat(Throw_Total_Footer(6) + (q3qty * -1), 2)

                            MastFlds(7) = numberformat(q3amt * -1, 2)
                            If Len(Trim(Throw_Total_Footer(7))) = 0 Then
                                Throw_Total_Footer(7) = 0
                            End If
                            Throw_Total_Footer(7) = numberformat(Throw_Total_Footer(7) + (q3amt * -1), 2)
                        Else
                            MastFlds(6) = numberformat(q3qty, 2)
                            If Len(Trim(Throw_Total_Footer(6))) = 0 Then
                                Throw_Total_Footer(6) = 0
                            End If
                            Throw_Total_Footer(6) = numberformat(Throw_Total_Footer(6) + (q3qty), 2)

                            MastFlds(7) = numberformat(q3amt, 2)
                            If Len(Trim(Throw_Total_Footer(7))) = 0 Then
                                Throw_Total_Footer(7) = 0
                            End If
                            Throw_Total_Footer(7) = numberformat(Throw_Total_Footer(7) + (q3amt), 2)
                        End If
                    Else
                        ' Quantity-only layout: quarter 3 takes index 4, which is quarter 2's
                        ' quantity in the amount layout.
                        If q3qty < 0 Then
                            MastFlds(4) = numberformat(q3qty * -1, 2)
                            If Len(Trim(Throw_Total_Footer(4))) = 0 Then
                                Throw_Total_Footer(4) = 0
                            End If
                            Throw_Total_Footer(4) = numberformat(Throw_Total_Footer(4) + (q3qty * -1), 2)
                        Else
                            MastFlds(4) = numberformat(q3qty, 2)
                            If Len(Trim(Throw_Total_Footer(4))) = 0 Then
                                Throw_Total_Footer(4) = 0
                            End If
                            Throw_Total_Footer(4) = numberformat(Throw_Total_Footer(4) + (q3qty), 2)
                        End If
                    End If

                    ' Quarter 4 uses columns 8 and 9 with amounts, and column 5 without.
                    If ReportFilters(4) = "Y" Then
                        If q4qty < 0 Or q4amt < 0 Then
                            MastFlds(8) = numberformat(q4qty * -1, 2)
                            If Len(Trim(Throw_Total_Footer(8))) = 0 Then
                                Throw_Total_Footer(8) = 0
                            End If
                            Throw_Total_Footer(8) = numberformat(Throw_Total_Footer(8) + (q4qty * -1), 2)

                            MastFlds(9) = numberformat(q4amt * -1, 2)
                            If Len(Trim(Throw_Total_Footer(9))) = 0 Then
                                Throw_Total_Footer(9) = 0
                            End If
                            Throw_Total_Footer(9) = numberformat(Throw_Total_Footer(9) + (q4amt * -1), 2)
                        Else
                            MastFlds(8) = numberformat(q4qty, 2)
                            If Len(Trim(Throw_Total_Footer(8))) = 0 Then
                                Throw_Total_Footer(8) = 0
                            End If
                            Throw_Total_Footer(8) = numberformat(Throw_Total_Footer(8) + (q4qty), 2)

                            MastFlds(9) = numberformat(q4amt, 2)
                            If Len(Trim(Throw_Total_Footer(9))) = 0 Then
                                Throw_Total_Footer(9) = 0
                            End If
                            Throw_Total_Footer(9) = numberformat(Throw_Total_Footer(9) + (q4amt), 2)
                        End If
                    Else
                        ' Quantity-only layout: quarter 4 takes index 5.
                        If q4qty < 0 Then
                            MastFlds(5) = numberformat(q4qty * -1, 2)
                            If Len(Trim(Throw_Total_Footer(5))) = 0 Then
                                Throw_Total_Footer(5) = 0
                            End If
                            Throw_Total_Footer(5) = numberformat(Throw_Total_Footer(5) + (q4qty * -1), 2)
                        Else
                            MastFlds(5) = numberformat(q4qty, 2)
                            If Len(Trim(Throw_Total_Footer(5))) = 0 Then
                                Throw_Total_Footer(5) = 0
                            End If
                            Throw_Total_Footer(5) = numberformat(Throw_Total_Footer(5) + (q4qty), 2)
                        End If
                    End If

                    ' The year total uses columns 10 and 11 with amounts, and column 6 without.
                    ' The sign test uses the year sums, so the total can be flipped differently
                    ' from the quarters. Example: q1qty = -5 and q2qty = 8 give tqty = 3. Quarter
                    ' 1 shows 5, quarter 2 shows 8, and the total shows 3.
                    If ReportFilters(4) = "Y" Then
                        If tqty < 0 Or tamt < 0 Then
                            MastFlds(10) = numberformat(tqty * -1, 2)
                            If Len(Trim(Throw_Total_Footer(10))) = 0 Then
                                Throw_Total_Footer(10) = 0
                            End If
                            Throw_Total_Footer(10) = numberformat(Throw_Total_Footer(10) + (tqty * -1), 2)

                            MastFlds(11) = numberformat(tamt * -1, 2)
                            If Len(Trim(Throw_Total_Footer(11))) = 0 Then
                                Throw_Total_Footer(11) = 0
                            End If
                            Throw_Total_Footer(11) = numberformat(Throw_Total_Footer(11) + (tamt * -1), 2)
                        Else
                            MastFlds(10) = numberformat(tqty, 2)
                            If Len(Trim(Throw_Total_Footer(10))) = 0 Then
                                Throw_Total_Footer(10) = 0
                            End If
                            Throw_Total_Footer(10) = numberformat(Throw_Total_Footer(10) + (tqty), 2)

                            MastFlds(11) = numberformat(tamt, 2)
                            If Len(Trim(Throw_Total_Footer(11))) = 0 Then
                                Throw_Total_Footer(11) = 0
                            End If
                            Throw_Total_Footer(11) = numberformat(Throw_Total_Footer(11) + (tamt), 2)
                        End If
                    Else
                        ' Quantity-only layout: the year total takes index 6, the last visible
                        ' column.
                        If tqty < 0 Then
                            MastFlds(6) = numberformat(tqty * -1, 2)
                            If Len(Trim(Throw_Total_Footer(6))) = 0 Then
                                Throw_Total_Footer(6) = 0
                            End If
                            Throw_Total_Footer(6) = numberformat(Throw_Total_Footer(6) + (tqty * -1), 2)
                        Else
                            MastFlds(6) = numberformat(tqty, 2)
                            If Len(Trim(Throw_Total_Footer(6))) = 0 Then
                                Throw_Total_Footer(6) = 0
                            End If
                            Throw_Total_Footer(6) = numberformat(Throw_Total_Footer(6) + (tqty), 2)
                        End If
                    End If

                    ' The row is built from the whole fifteen-slot array. Only the slots that
                    ' match the current columns were filled for this item.
                    MastItems = New System.Windows.Forms.ListViewItem(MastFlds)
                    ' The tag is a ';'-separated string made of the key
                    ' onclickItemwiseTransQtrSaleAnalysis, the item name, filter 1, filter 2 and
                    ' filter 4, each followed by ';'. It keeps the row's item name together with
                    ' the filters used to build it.
                    MastItems.Tag = "onclickItemwiseTransQtrSaleAnalysis;" & readv!name.Value & ";" & ReportFilters(1) & ";" & ReportFilters(2) & ";" & ReportFilters(4) & ";"
                    MastList.Items.Add(MastItems)


                Else
                    ' Items whose year quantity and year amount are both zero get no row and add
                    ' nothing to the footer. An item whose quarters cancel out, such as +5 and -5,
                    ' also has tqty = 0, and it is skipped unless its amount is non-zero.
                    If tqty <> 0 Or tamt <> 0 Then
                        MastFlds(0) = readv!name.Value
                        MastFlds(1) = readv!unit.Value

                        ' From here to the row add, the code mirrors the show-all branch: the same
                        ' column indexes, the same sign rules and the same footer indexes.
                        If ReportFilters(4) = "Y" Then
                            If q1qty < 0 Or q1amt < 0 Then
                                MastFlds(2) = numberformat(q1qty * -1, 2)
                                If Len(Trim(Throw_Total_Footer(2))) = 0 Then
                                    Throw_Total_Footer(2) = 0
                                End If
                                Throw_Total_Footer(2) = numberformat(Throw_Total_Footer(2) + (q1qty * -1), 2)

                                MastFlds(3) = numberformat(q1amt * -1, 2)
                                If Len(Trim(Throw_Total_Footer(3))) = 0 Then
                                    Throw_Total_Footer(3) = 0
                                End If
                                Throw_Total_Footer(3) = numberformat(Throw_Total_Footer(3) + (q1amt * -1), 2)
                            Else
                                MastFlds(2) = numberformat(q1qty, 2)
                                If Len(Trim(Throw_Total_Footer(2))) = 0 Then
                                    Throw_Total_Footer(2) = 0
                                End If
                                Throw_Total_Footer(2) = numberformat(Throw_Total_Footer(2) + (q1qty), 2)

                                MastFlds(3) = numberformat(q1amt, 2)
                                If Len(Trim(Throw_Total_Footer(3))) = 0 Then
                                    Throw_Total_Footer(3) = 0
                                End If
                                Throw_Total_Footer(3) = numberformat(Throw_Total_Footer(3) + (q1amt), 2)
                            End If
                        Else
                            ' Quantity-only quarter 1: only a negative quantity is flipped, and it
                            ' goes to column 2.
                            If q1qty < 0 Then
                                MastFlds(2) = numberformat(q1qty * -1, 2)
                                If Len(Trim(Throw_Total_Footer(2))) = 0 Then
                                    Throw_Total_Footer(2) = 0
                                End If
                                Throw_Total_Footer(2) = numberformat(Throw_Total_Footer(2) + (q1qty * -1), 2)
                            Else
                                MastFlds(2) = numberformat(q1qty, 2)
                                If Len(Trim(Throw_Total_Footer(2))) = 0 Then
                                    Throw_Total_Footer(2) = 0
                                End If
                                Throw_Total_Footer(2) = numberformat(Throw_Total_Footer(2) + (q1qty), 2)
                            End If

                        End If


                        ' Quarter 2 again uses columns 4 and 5 with amounts, and 3 without.
                        If ReportFilters(4) = "Y" Then
                            If q2qty < 0 Or q2amt < 0 Then
                                MastFlds(4) = numberformat(q2qty * -1, 2)
                                If Len(Trim(Throw_Total_Footer(4))) = 0 Then
                                    Throw_Total_Footer(4) = 0
                                End If
                                Throw_Total_Footer(4) = numberformat(Throw_Total_Footer(4) + (q2qty * -1), 2)

                                MastFlds(5) = numberformat(q2amt * -1, 2)
                                If Len(Trim(Throw_Total_Footer(5))) = 0 Then
                                    Throw_Total_Footer(5) = 0
                                End If
                                Throw_Total_Footer(5) = numberformat(Throw_Total_Footer(5) + (q2amt * -1), 2)
                            Else
                                MastFlds(4) = numberformat(q2qty, 2)
                                If Len(Trim(Throw_Total_Footer(4))) = 0 Then
                                    Throw_Total_Footer(4) = 0
                                End If
                                Throw_Total_Footer(4) = numberformat(Throw_Total_Footer(4) + (q2qty), 2)

                                MastFlds(5) = numberformat(q2amt, 2)
                                If Len(Trim(Throw_Total_Footer(5))) = 0 Then
                                    Throw_Total_Footer(5) = 0
                                End If
                                Throw_Total_Footer(5) = numberformat(Throw_Total_Footer(5) + (q2amt), 2)
                            End If
                        Else
                            ' Quantity-only quarter 2 lands at index 3, matching the header order
                            ' built above.
                            If q2qty < 0 Then
                                MastFlds(3) = numberformat(q2qty * -1, 2)
                                If Len(Trim(Throw_Total_Footer(3))) = 0 Then
                                    Throw_Total_Footer(3) = 0
                                End If
                                Throw_Total_Footer(3) = numberformat(Throw_Total_Footer(3) + (q2qty * -1), 2)
                            Else
                                MastFlds(3) = numberformat(q2qty, 2)
                                If Len(Trim(Throw_Total_Footer(3))) = 0 Then
                                    Throw_Total_Footer(3) = 0
                                End If
                                Throw_Total_Footer(3) = numberformat(Throw_Total_Footer(3) + (q2qty), 2)
                            End If
                        End If


                        ' Quarter 3 again uses columns 6 and 7 with amounts, and 4 without.
                        If ReportFilters(4) = "Y" Then
                            If q3qty < 0 Or q3amt < 0 Then
                                MastFlds(6) = numberformat(q3qty * -1, 2)
                                If Len(Trim(Throw_Total_Footer(6))) = 0 Then
                                    Throw_Total_Footer(6) = 0
                                End If
                                Throw_Total_Footer(6) = numberformat(Throw_Total_Footer(6) + (q3qty * -1), 2)

                                MastFlds(7) = numberformat(q3amt * -1, 2)
                                If Len(Trim(Throw_Total_Footer(7))) = 0 Then
                                    Throw_Total_Footer(7) = 0
                                End If
                                Throw_Total_Footer(7) = numberformat(Throw_Total_Footer(7) + (q3amt * -1), 2)
                            Else
                                MastFlds(6) = numberformat(q3qty, 2)
                                If Len(Trim(Throw_Total_Footer(6))) = 0 Then
                                    Throw_Total_Footer(6) = 0
                                End If
                                Throw_Total_Footer(6) = numberformat(Throw_Total_Footer(6) + (q3qty), 2)

                                MastFlds(7) = numberformat(q3amt, 2)
                                If Len(Trim(Throw_Total_Footer(7))) = 0 Then
                                    Throw_Total_Footer(7) = 0
                                End If
                                Throw_Total_Footer(7) = numberformat(Throw_Total_Footer(7) + (q3amt), 2)
                            End If
                        Else
                            ' Quantity-only quarter 3 lands at index 4.
                            If q3qty < 0 Then
                                MastFlds(4) = numberformat(q3qty * -1, 2)
                                If Len(Trim(Throw_Total_Footer(4))) = 0 Then
                                    Throw_Total_Footer(4) = 0
                                End If
                                Throw_Total_Footer(4) = numberformat(Throw_Total_Footer(4) + (q3qty * -1), 2)
                            Else
                                MastFlds(4) = numberformat(q3qty, 2)
                                If Len(Trim(Throw_Total_Footer(4))) = 0 Then
                                    Throw_Total_Footer(4) = 0
                                End If
                                Throw_Total_Footer(4) = numberformat(Throw_Total_Footer(4) + (q3qty), 2)
                            End If
                        End If

                        ' Quarter 4 again uses columns 8 and 9 with amounts, and 5 without.
                        If ReportFilters(4) = "Y" Then
                            If q4qty < 0 Or q4amt < 0 Then
                                MastFlds(8) = numberformat(q4qty * -1, 2)
                                If Len(Trim(Throw_Total_Footer(8))) = 0 Then
                                    Throw_Total_Footer(8) = 0
                                End If
                                Throw_Total_Footer(8) = numberformat(Throw_Total_Footer(8) + (q4qty * -1), 2)

                                MastFlds(9) = numberformat(q4amt * -1, 2)
                                If Len(Trim(Throw_Total_Footer(9))) = 0 Then
                                    Throw_Total_Footer(9) = 0
                                End If
                                Throw_Total_Footer(9) = numberformat(Throw_Total_Footer(9) + (q4amt * -1), 2)
                            Else
                                MastFlds(8) = numberformat(q4qty, 2)
                                If Len(Trim(Throw_Total_Footer(8))) = 0 Then
                                    Throw_Total_Footer(8) = 0
                                End If
                                Throw_Total_Footer(8) = numberformat(Throw_Total_Footer(8) + (q4qty), 2)

                                MastFlds(9) = numberformat(q4amt, 2)
                                If Len(Trim(Throw_Total_Footer(9))) = 0 Then
                                    Throw_Total_Footer(9) = 0
                                End If
                                Throw_Total_Footer(9) = numberformat(Throw_Total_Footer(9) + (q4amt), 2)
                            End If
                        Else
                            ' Quantity-only quarter 4 lands at index 5.
                            If q4qty < 0 Then
                                MastFlds(5) = numberformat(q4qty * -1, 2)
                                If Len(Trim(Throw_Total_Footer(5))) = 0 Then
                                    Throw_Total_Footer(5) = 0
                                End If
                                Throw_Total_Footer(5) = numberformat(Throw_Total_Footer(5) + (q4qty * -1), 2)
                            Else
                                MastFlds(5) = numberformat(q4qty, 2)
                                If Len(Trim(Throw_Total_Footer(5))) = 0 Then
                                    Throw_Total_Footer(5) = 0
                                End If
                                Throw_Total_Footer(5) = numberformat(Throw_Total_Footer(5) + (q4qty), 2)
                            End If
                        End If

                        ' The year total uses columns 10 and 11 with amounts, and its sign is
                        ' decided by tqty and tamt, not by the quarters.
                        If ReportFilters(4) = "Y" Then
                            If tqty < 0 Or tamt < 0 Then
                                MastFlds(10) = numberformat(tqty * -1, 2)
                                If Len(Trim(Throw_Total_Footer(10))) = 0 Then
                                    Throw_Total_Footer(10) = 0
                                End If
                                Throw_Total_Footer(10) = numberformat(Throw_Total_Footer(10) + (tqty * -1), 2)

                                MastFlds(11) = numberformat(tamt * -1, 2)
                                If Len(Trim(Throw_Total_Footer(11))) = 0 Then
                                    Throw_Total_Footer(11) = 0
                                End If
                                Throw_Total_Footer(11) = numberformat(Throw_Total_Footer(11) + (tamt * -1), 2)
                            Else
                                MastFlds(10) = numberformat(tqty, 2)
                                If Len(Trim(Throw_Total_Footer(10))) = 0 Then
                                    Throw_Total_Footer(10) = 0
                                End If
                                Throw_Total_Footer(10) = numberformat(Throw_Total_Footer(10) + (tqty), 2)

                                MastFlds(11) = numberformat(tamt, 2)
                                If Len(Trim(Throw_Total_Footer(11))) = 0 Then
                                    Throw_Total_Footer(11) = 0
                                End If
                                Throw_Total_Footer(11) = numberformat(Throw_Total_Footer(11) + (tamt), 2)
                            End If
                        Else
                            ' Quantity-only year total lands at index 6.
                            If tqty < 0 Then
                                MastFlds(6) = numberformat(tqty * -1, 2)
                                If Len(Trim(Throw_Total_Footer(6))) = 0 Then
                                    Throw_Total_Footer(6) = 0
                                End If
                                Throw_Total_Footer(6) = numberformat(Throw_Total_Footer(6) + (tqty * -1), 2)
                            Else
                                MastFlds(6) = numberformat(tqty, 2)
                                If Len(Trim(Throw_Total_Footer(6))) = 0 Then
                                    Throw_Total_Footer(6) = 0
                                End If
                                Throw_Total_Footer(6) = numberformat(Throw_Total_Footer(6) + (tqty), 2)
                            End If
                        End If


                        ' Reached only for items with a non-zero year quantity or amount, so every
                        ' listed row here has added something to the footer.
                        MastItems = New System.Windows.Forms.ListViewItem(MastFlds)
                        ' Same tag layout as in the show-all branch.
                        MastItems.Tag = "onclickItemwiseTransQtrSaleAnalysis;" & readv!name.Value & ";" & ReportFilters(1) & ";" & ReportFilters(2) & ";" & ReportFilters(4) & ";"
                        MastList.Items.Add(MastItems)
                    End If
                End If

                ' The next item is read only after the current item's row, if any, has been added.
                readv.MoveNext()
            Loop
            ' Closed once the loop ends, whether it ran through every item or stopped early on
            ' reportAbort.
            readv.Close()
        End If

        ' Runs after either branch. Both shared flags are set to True and the bar is hidden, and
        ' DoEvents lets the form repaint before control returns to the caller.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        System.Windows.Forms.Application.DoEvents()
    End Sub


End Class
