' Builds a quarterly sales report for account groups and shows it in a WinForms ListView. Each
' group is read from master1 with mastertype 1. For each group, one grouped query over Tran2 and
' Tran1 sums quantity and amount per calendar month, inside the twelve months that start at
' Comp_BooksFrom. Those month sums are folded into four quarters and a yearly total, then written
' as formatted text cells. ReportFilters(3) sets the column layout: quantity/amount pairs when it
' is "Y", amounts alone otherwise. Running column totals are kept in Throw_Total_Footer, and
' ReportReload with RefreshReport decides whether a call builds the report or only asks a running
' build to stop.
Imports GALRAZO.modGRepFilters
Imports System.Data.SqlClient
Imports GALRAZO.MixReportDAL

Partial Public Class MixReport


    ''' <summary>
    ''' Fills MastList and the header labels from the database. ReportFilters is read by position.
    ''' Index 0 picks whether an extra tran1.v2 filter applies ("N" means none). Index 1 is the name
    ''' passed to MasterName2Code and shown in the header. Index 2 "Y" keeps groups with zero
    ''' totals. Index 3 "Y" adds quantity columns. Throw_Total_Footer returns per-column running
    ''' totals to the caller. ReportReload is passed ByRef so the True set here persists for the
    ''' next call.
    ''' </summary>
    Sub PartywiseGrpQtrSaleAnalysis(ByRef LableHading As Label, _
                            ByRef PrgressBar As ProgressBar, _
                                    ByRef MastList As ListView, _
                                    ByRef ReportFilters As ArrayList, _
                                    ByRef Throw_Total_Footer() As String, _
                                    ByRef Lbl_Header2 As Label, _
                                    ByRef Lbl_Header3 As Label, _
                                    ByRef Lbl_Header4 As Label, _
                                    ByRef Lbl_Header5 As Label, _
                                    ByRef Lbl_Footer1 As Label, _
                                    ByRef Lbl_Footer2 As Label, _
                                    ByRef Lbl_Footer3 As Label, _
                                    ByRef Lbl_Footer4 As Label, _
                                    ByRef SelectedMaster() As String, _
                                    ByRef RefreshReport As CheckBox, _
                                    ByRef ReportReload As Boolean)
        ' Read once, before the loop, so the month column of the per-group query is built the same
        ' way for every group.
        Dim Acc_Model As String = DatabaseHandles.ActiveModel
        Dim ReportProgress As Long

        ' These are the per-group accumulators: TQ is summed quantity and TA is summed amount for
        ' each quarter. TotalQ and TotalA cover all twelve months. They are zeroed again at the
        ' start of each group, so one group's figures never reach the next row.
        Dim Qtr1TQ As Double
        Dim Qtr1TA As Double
        Dim Qtr2TQ As Double
        Dim Qtr2TA As Double
        Dim Qtr3TQ As Double
        Dim Qtr3TA As Double
        Dim Qtr4TQ As Double
        Dim Qtr4TA As Double
        Dim TotalQ As Double
        Dim TotalA As Double

        ' When the refresh box is ticked and a report was already loaded, this call only stops
        ' work. It raises reportAbort so a running loop leaves before its next group, marks
        ' tmpentercnt, hides the bar and lets pending UI messages run. Otherwise ReportReload
        ' becomes True before building, so the next call with the box ticked takes this stop path.
        If RefreshReport.Checked And ReportReload = True Then
            tmpentercnt = True
            reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            Exit Sub
        Else
            ReportReload = True
        End If
        LableHading.Text = "Party wise Sale Analysis"


        ' Items and columns are both cleared because the layout can differ between runs: eleven
        ' columns with quantities, six without. Leftover columns would misalign the new cells.
        MastList.Items.Clear()

        MastList.Columns.Clear()
        MastList.Refresh()
        ' Header and footer labels are prepared before the columns are laid out. This is called
        ' again after reportHD, and Lbl_Header2 and Lbl_Header3 are assigned only after that
        ' second call.
        Call ReportHeadFoot(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        Dim ReportHead(12) As Object
        Dim Months(12) As Object
        ' dtTmp is the books-start date. It fixes both the month order below and the date range
        ' sent with each group query.
        Dim dtTmp As Date = Comp_BooksFrom
        Dim i As Integer
        ' Months(i) is the month number i months after the books start, so Months(0..2) form
        ' quarter 1, Months(3..5) quarter 2, and so on. Example: with books from 1 April, Months
        ' holds 4,5,6,7,8,9,10,11,12,1,2,3. That makes April–June Qtr1 and January–March Qtr4.
        ' Twelve consecutive months include each month number exactly once. Element 12 is never
        ' filled.
        For i = 0 To 11
            Months(i) = Month(DateAdd(Microsoft.VisualBasic.DateInterval.Month, i, dtTmp))
        Next
        ' Column 0 is the group name. With ReportFilters(3) = "Y" the layout is the name, four
        ' quantity/amount pairs, Total Qty and Total Amt: eleven columns, cell indexes 0–10.
        ' Otherwise it is the name, four quarter amounts and Total Amt: six columns, indexes 0–5.
        ' The cell indexes used when filling rows below must keep this order.
        MastList.Columns.Add("Account Group Name", 180, HorizontalAlignment.Left)

        If ReportFilters(3) = "Y" Then
            MastList.Columns.Add("Qtr1 Qty.", 120, HorizontalAlignment.Right)
            MastList.Columns.Add("Amt.", 120, HorizontalAlignment.Right)

        Else
            MastList.Columns.Add("Qtr1 Amt.", 120, HorizontalAlignment.Right)
        End If
        If ReportFilters(3) = "Y" Then
            MastList.Columns.Add("Qtr2 Qty.", 120, HorizontalAlignment.Right)
            MastList.Columns.Add("Amt.", 120, HorizontalAlignment.Right)

        Else
            MastList.Columns.Add("Qtr2 Amt.", 120, HorizontalAlignment.Right)
        End If
        If ReportFilters(3) = "Y" Then
            MastList.Columns.Add("Qtr3 Qty.", 120, HorizontalAlignment.Right)
            MastList.Columns.Add("Amt.", 120, HorizontalAlignment.Right)

        Else
            MastList.Columns.Add("Qtr3 Amt.", 120, HorizontalAlignment.Right)
        End If
        If ReportFilters(3) = "Y" Then
            MastList.Columns.Add("Qtr4 Qty.", 120, HorizontalAlignment.Right)
            MastList.Columns.Add("Amt.", 120, HorizontalAlignment.Right)

        Else
            MastList.Columns.Add("Qtr4 Amt.", 120, HorizontalAlignment.Right)
        End If
        If ReportFilters(3) = "Y" Then
            MastList.Columns.Add("Total Qty", 120, HorizontalAlignment.Right)
        End If
        ' Total Amt is added in both layouts and is always the last column.
        MastList.Columns.Add("Total Amt", 120, HorizontalAlignment.Right)

        ' Details view is needed for the columns and subitems to appear at all.
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        ' Called once every column exists, with the report's name as its key, so it sees the
        ' finished column set.
        Call reportHD("PartywiseGrpQtrSaleAnalysis", MastList)
        ' One cell buffer is reused for every row. Each ListViewItem built from it receives all
        ' 101 texts, but the ListView shows only as many as there are columns. Only slots 0–15 are
        ' cleared per group, which covers the highest index written (10).
        Dim tMastList(100) As String
        Dim lvi As System.Windows.Forms.ListViewItem

        Dim q As String
        Dim GetRecordSet As ADODB.Recordset
        ' Second call; the header texts set just below come after it.
        Call ReportHeadFoot(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        ' For any value other than "Y", Lbl_Header2 keeps whatever ReportHeadFoot gave it.
        If ReportFilters(0) = "Y" Then
            Lbl_Header2.Text = "MC Name : " & ReportFilters(1)
        End If
        Lbl_Header3.Text = "Quaterly"
        Qtr1TQ = 0
        Qtr1TA = 0
        Qtr2TQ = 0
        Qtr2TA = 0
        Qtr3TQ = 0
        Qtr3TA = 0
        Qtr4TQ = 0
        Qtr4TA = 0
        TotalQ = 0
        TotalA = 0

        Dim tcode As Long
        tcode = 999999999999999999
        Dim ssql As String
        ' Groups come back sorted by name, so report rows appear in that order. The code column
        ' feeds GroupAccountCodes, and nme becomes the row label.
        ssql = "select code , name as nme from master1 where mastertype=1 order by name "
        Dim GetRecordSet1 As ADODB.Recordset
        GetRecordSet = New ADODB.Recordset
        ' The RecordCount of this recordset drives the progress bar below, so the bar is only
        ' meaningful if it reports the real number of groups.
        GetRecordSet = QueryExecutor.RunSqlQueryReturn(ssql, 1)
        ' Counting starts at 1, so the bar reaches 100 on the last group rather than one step
        ' short.
        ReportProgress = 1
        Do While GetRecordSet.EOF = False

            ' reportAbort is read only here, before each group, so a stop request takes effect
            ' between groups and never in the middle of a row. This method only ever sets it True,
            ' so it must be False when a build begins, or no rows are produced.
            If reportAbort = True Then
                Exit Do
            End If
            ' The value is the share of groups reached, converted to a whole number. Example: the
            ' 3rd of 7 groups gives 3 / 7 * 100 = 42.86, stored as 43, and the 7th gives 100. With
            ' no groups the loop body never runs, so RecordCount is never divided into.
            PrgressBar.Value = (ReportProgress / GetRecordSet.RecordCount) * 100
            ReportProgress = ReportProgress + 1

            ' The cells are cleared so a value from the previous group cannot show through in a
            ' cell this group leaves untouched.
            tMastList(0) = ""
            tMastList(1) = ""
            tMastList(2) = ""
            tMastList(3) = ""
            tMastList(4) = ""
            tMastList(5) = ""
            tMastList(6) = ""
            tMastList(7) = ""
            tMastList(8) = ""
            tMastList(9) = ""
            tMastList(10) = ""
            tMastList(11) = ""
            tMastList(12) = ""
            tMastList(13) = ""
            tMastList(14) = ""
            tMastList(15) = ""

            Qtr1TQ = 0
            Qtr1TA = 0
            Qtr2TQ = 0
            Qtr2TA = 0
            Qtr3TQ = 0
            Qtr3TA = 0
            Qtr4TQ = 0
            Qtr4TA = 0
            TotalQ = 0
            TotalA = 0

            Dim tAcgroup As String
            ' The text from GroupAccountCodes for this group, with "-1" appended, is pasted
            ' straight into the tran1.v1 IN list of the query below. It therefore has to form
            ' valid SQL list text.
            tAcgroup = GroupAccountCodes(GetRecordSet.Fields("code").Value) & "-1"

            Dim SSQL1 As String
            ' There are two query shapes. With ReportFilters(0) = "N" only the group filter
            ' applies. For any other value, vouchers must also have tran1.v2 among the codes
            ' MasterName2Code returns for the name in ReportFilters(1).
            If ReportFilters(0) = "N" Then
                SSQL1 = "SELECT  "
                ' The month column is aliased as m only when the model is not "Acc_Model". The
                ' reader below uses Fields(0), by position, so both shapes work without changing
                ' it.
                If Acc_Model = "Acc_Model" Then
                    SSQL1 = SSQL1 & "  month(tran2.Dated)"
                Else
                    SSQL1 = SSQL1 & " month(tran2.Dated) as m"
                End If
                ' netqty sums tran2.v145 and netamt sums tran2.v3 for each month. These two names
                ' are what the month loop reads.
                SSQL1 = SSQL1 & ",sum(tran2.v145) as netqty ,sum(tran2.v3) as netamt "
                SSQL1 = SSQL1 & " FROM Tran2   LEFT JOIN Tran1  ON tran2.vchcode= tran1.vchcode "
                ' The query keeps to the twelve months Months lists, so each month row it groups
                ' by stands for one month of the books year, not that month of every year. The
                ' Tran1 conditions in WHERE drop Tran2 rows with no matching Tran1 row, so the
                ' LEFT JOIN acts as an inner join here.
                SSQL1 = SSQL1 & " where tran2.trantype=1 and tran1.v1 in (" & tAcgroup & ") and tran1.vchtype in (9,3) and tran2.dated >= ? and tran2.dated < ? group by month(tran2.dated)  "
            Else
                SSQL1 = "SELECT  "
                If Acc_Model = "Acc_Model" Then
                    SSQL1 = SSQL1 & "  month(tran2.Dated)"
                Else
                    SSQL1 = SSQL1 & " month(tran2.Dated) as m"
                End If
                SSQL1 = SSQL1 & ",sum(tran2.v145) as netqty ,sum(tran2.v3) as netamt "
                SSQL1 = SSQL1 & " FROM Tran2   LEFT JOIN Tran1  ON tran2.vchcode= tran1.vchcode "
                ' The v2 code list is also pasted into the SQL text as-is. The rest matches the
                ' other branch, including the two date placeholders.
                SSQL1 = SSQL1 & " where tran2.trantype=1 and tran1.v1 in (" & tAcgroup & ") and tran1.v2 in (" & MasterData.MasterName2Code(CStr(ReportFilters(1)), 11, 0) & ") and tran1.vchtype in (9,3) and tran2.dated >= ? and tran2.dated < ? group by month(tran2.dated)  "

            End If
            GetRecordSet1 = New ADODB.Recordset
            ' The two ? placeholders receive the books start and the date twelve months later,
            ' giving a half-open range. Example: books from 1 April select dates from 1 April up
            ' to, but not including, 1 April of the next year. Each month number returned then
            ' belongs to exactly one month of that books year.
            GetRecordSet1 = AccountingVoucherUDT.RunParamQuery(SSQL1, New Object() {dtTmp, DateAdd(DateInterval.Month, 12, dtTmp)})
            ' There is one row per month with sales, in no guaranteed order. Months without sales
            ' return no row and leave the sums untouched.
            While GetRecordSet1.EOF = False

                ' Each month row is tested against the twelve positions in Months. Because those
                ' numbers are distinct, a row passes one test only and adds its netqty and netamt
                ' to exactly one quarter and to the yearly total. Positions 0–2 feed Qtr1.
                If GetRecordSet1.Fields(0).Value = Months(0) Then
                    TotalQ = TotalQ + GetRecordSet1.Fields("netqty").Value
                    TotalA = TotalA + GetRecordSet1.Fields("netamt").Value
                    Qtr1TQ = Qtr1TQ + GetRecordSet1.Fields("netqty").Value
                    Qtr1TA = Qtr1TA + GetRecordSet1.Fields("netamt").Value
                End If
                If GetRecordSet1.Fields(0).Value = Months(1) Then
                    Qtr1TQ = Qtr1TQ + GetRecordSet1.Fields("netqty").Value
                    Qtr1TA = Qtr1TA + GetRecordSet1.Fields("netamt").Value
                    TotalQ = TotalQ + GetRecordSet1.Fields("netqty").Value
                    TotalA = TotalA + GetRecordSet1.Fields("netamt").Value
                End If
                If GetRecordSet1.Fields(0).Value = Months(2) Then
                    Qtr1TQ = Qtr1TQ + GetRecordSet1.Fields("netqty").Value
                    Qtr1TA = Qtr1TA + GetRecordSet1.Fields("netamt").Value
                    TotalQ = TotalQ + GetRecordSet1.Fields("netqty").Value
                    TotalA = TotalA + GetRecordSet1.Fields("netamt").Value
                End If

                ' Positions 3–5 feed Qtr2; with books from April that is July, August and
                ' September.
                If GetRecordSet1.Fields(0).Value = Months(3) Then
                    Qtr2TQ = Qtr2TQ + GetRecordSet1.Fields("netqty").Value
                    Qtr2TA = Qtr2TA + GetRecordSet1.Fields("netamt").Value
                    TotalQ = TotalQ + GetRecordSet1.Fields("netqty").Value
                    TotalA = TotalA + GetRecordSet1.Fields("netamt").Value

                End If
                If GetRecordSet1.Fields(0).Value = Months(4) Then
                    Qtr2TQ = Qtr2TQ + GetRecordSet1.Fields("netqty").Value
                    Qtr2TA = Qtr2TA + GetRecordSet1.Fields("netamt").Value
                    TotalQ = TotalQ + GetRecordSet1.Fields("netqty").Value
                    TotalA = TotalA + GetRecordSet1.Fields("netamt").Value


                End If
                If GetRecordSet1.Fields(0).Value = Months(5) Then

                    Qtr2TQ = Qtr2TQ + GetRecordSet1.Fields("netqty").Value
                    Qtr2TA = Qtr2TA + GetRecordSet1.Fields("netamt").Value
                    TotalQ = TotalQ + GetRecordSet1.Fields("netqty").Value
                    TotalA = TotalA + GetRecordSet1.Fields("netamt").Value


                End If

                ' Positions 6–8 feed Qtr3: October to December for an April start.
                If GetRecordSet1.Fields(0).Value = Months(6) Then

                    Qtr3TQ = Qtr3TQ + GetRecordSet1.Fields("netqty").Value
                    Qtr3TA = Qtr3TA + GetRecordSet1.Fields("netamt").Value
                    TotalQ = TotalQ + GetRecordSet1.Fields("netqty").Value
                    TotalA = TotalA + GetRecordSet1.Fields("netamt").Value

                End If
                If GetRecordSet1.Fields(0).Value = Months(7) Then
                    Qtr3TQ = Qtr3TQ + GetRecordSet1.Fields("netqty").Value
                    Qtr3TA = Qtr3TA + GetRecordSet1.Fields("netamt").Value

                    TotalQ = TotalQ + GetRecordSet1.Fields("netqty").Value
                    TotalA = TotalA + GetRecordSet1.Fields("netamt").Value
                End If
                If GetRecordSet1.Fields(0).Value = Months(8) Then
                    Qtr3TQ = Qtr3TQ + GetRecordSet1.Fields("netqty").Value
                    Qtr3TA = Qtr3TA + GetRecordSet1.Fields("netamt").Value
                    TotalQ = TotalQ + GetRecordSet1.Fields("netqty").Value
                    TotalA = TotalA + GetRecordSet1.Fields("netamt").Value
                End If
                ' Positions 9–11 feed Qtr4: January to March for an April start.
                If GetRecordSet1.Fields(0).Value = Months(9) Then
                    Qtr4TQ = Qtr4TQ + GetRecordSet1.Fields("netqty").Value
                    Qtr4TA = Qtr4TA + GetRecordSet1.Fields("netamt").Value
                    TotalQ = TotalQ + GetRecordSet1.Fields("netqty").Value
                    TotalA = TotalA + GetRecordSet1.Fields("netamt").Value
                End If
                If GetRecordSet1.Fields(0).Value = Months(10) Then
                    Qtr4TQ = Qtr4TQ + GetRecordSet1.Fields("netqty").Value
                    Qtr4TA = Qtr4TA + GetRecordSet1.Fields("netamt").Value
                    TotalQ = TotalQ + GetRecordSet1.Fields("netqty").Value
                    TotalA = TotalA + GetRecordSet1.Fields("netamt").Value
                End If
                If GetRecordSet1.Fields(0).Value = Months(11) Then
                    Qtr4TQ = Qtr4TQ + GetRecordSet1.Fields("netqty").Value
                    Qtr4TA = Qtr4TA + GetRecordSet1.Fields("netamt").Value
                    TotalQ = TotalQ + GetRecordSet1.Fields("netqty").Value
                    TotalA = TotalA + GetRecordSet1.Fields("netamt").Value
                End If
                GetRecordSet1.MoveNext()
            End While
            ' Closed for each group, because a fresh recordset is opened for every group.
            GetRecordSet1.Close()
            ' With ReportFilters(2) = "Y" every group gets a row, including groups without sales,
            ' whose value cells stay blank. Otherwise the Else branch adds a row only when the
            ' yearly quantity or amount is non-zero. Both branches format cells and grow the
            ' footer totals in the same way.
            If ReportFilters(2) = "Y" Then

                ' The label comes from nme, the alias the list query gives master1.name.
                tMastList(0) = GetRecordSet.Fields("nme").Value


                ' In the quantity layout a quarter is shown as a magnitude. When either its
                ' quantity or its amount is below zero, both are multiplied by -1 before
                ' formatting. Example: quantity -10 with amount -1500 shows 10 and 1500 to two
                ' decimals, and the footer adds those flipped values.
                If ReportFilters(3) = "Y" Then
                    If Qtr1TQ < 0 Or Qtr1TA < 0 Then
                        tMastList(1) = FormatAmount(Qtr1TQ * -1, 2)
                        ' An empty footer slot is seeded with 0 first. The stored text is then
                        ' turned back into a number by the + with a Double, added to, and
                        ' formatted again. Example: two groups with Qtr1 quantities 4 and 6 leave
                        ' 10, formatted to two decimals, in slot 1.
                        If Len(Trim(Throw_Total_Footer(1))) = 0 Then Throw_Total_Footer(1) = 0
                        Throw_Total_Footer(1) = FormatAmount(Throw_Total_Footer(1) + Qtr1TQ * -1, 2)

                        tMastList(2) = FormatAmount(Qtr1TA * -1, 2)
                        If Len(Trim(Throw_Total_Footer(2))) = 0 Then Throw_Total_Footer(2) = 0
                        Throw_Total_Footer(2) = FormatAmount(Throw_Total_Footer(2) + Qtr1TA * -1, 2)
                    ElseIf Qtr1TQ > 0 Or Qtr1TA > 0 Then
                        tMastList(1) = FormatAmount(Qtr1TQ, 2)
                        If Len(Trim(Throw_Total_Footer(1))) = 0 Then Throw_Total_Footer(1) = 0
                        Throw_Total_Footer(1) = FormatAmount(Throw_Total_Footer(1) + Qtr1TQ, 2)

                        tMastList(2) = FormatAmount(Qtr1TA, 2)
                        If Len(Trim(Throw_Total_Footer(2))) = 0 Then Throw_Total_Footer(2) = 0
                        Throw_Total_Footer(2) = FormatAmount(Throw_Total_Footer(2) + Qtr1TA, 2)
                    Else
                        tMastList(1) = ""
                        tMastList(2) = ""
                    End If
                Else
                    ' In the amount-only layout this quarter's amount goes to cell and footer slot
                    ' 1. The later quarters use 2, 3 and 4, with the total in 5, matching the
                    ' six-column header. The same sign rule applies to the amount alone.
                    If Qtr1TA < 0 Then
                        tMastList(1) = FormatAmount(Qtr1TA * -1, 2)
                        If Len(Trim(Throw_Total_Footer(1))) = 0 Then Throw_Total_Footer(1) = 0
                        Throw_Total_Footer(1) = FormatAmount(Throw_Total_Footer(1) + Qtr1TA * -1, 2)
                    ElseIf Qtr1TA > 0 Then
                        tMastList(1) = FormatAmount(Qtr1TA, 2)
                        If Len(Trim(Throw_Total_Footer(1))) = 0 Then Throw_Total_Footer(1) = 0
                        Throw_Total_Footer(1) = FormatAmount(Throw_Total_Footer(1) + Qtr1TA, 2)
                    Else
                        tMastList(1) = ""
                    End If
                End If

                ' Qtr2 uses cells and footer slots 3 and 4 in the quantity layout, and slot 2
                ' without quantities.
                If ReportFilters(3) = "Y" Then

                    If Qtr2TQ < 0 Or Qtr2TA < 0 Then
                        tMastList(3) = FormatAmount(Qtr2TQ * -1, 2)
                        If Len(Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0
                        Throw_Total_Footer(3) = FormatAmount(Throw_Total_Footer(3) + Qtr2TQ * -1, 2)

                        tMastList(4) = FormatAmount(Qtr2TA * -1, 2)
                        If Len(Trim(Throw_Total_Footer(4))) = 0 Then Throw_Total_Footer(4) = 0
                        Throw_Total_Footer(4) = FormatAmount(Throw_Total_Footer(4) + Qtr2TA * -1, 2)
                    ElseIf Qtr2TQ > 0 Or Qtr2TA > 0 Then
                        tMastList(3) = FormatAmount(Qtr2TQ, 2)
                        If Len(Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0
                        Throw_Total_Footer(3) = FormatAmount(Throw_Total_Footer(3) + Qtr2TQ, 2)

                        tMastList(4) = FormatAmount(Qtr2TA, 2)
                        If Len(Trim(Throw_Total_Footer(4))) = 0 Then Throw_Total_Footer(4) = 0
                        Throw_Total_Footer(4) = FormatAmount(Throw_Total_Footer(4) + Qtr2TA, 2)

                    Else
                        tMastList(3) = ""
                        tMastList(4) = ""
                    End If
                Else
                    If Qtr2TA < 0 Then
                        tMastList(2) = FormatAmount(Qtr2TA * -1, 2)
                        If Len(Trim(Throw_Total_Footer(2))) = 0 Then Throw_Total_Footer(2) = 0
                        Throw_Total_Footer(2) = FormatAmount(Throw_Total_Footer(2) + Qtr2TA * -1, 2)
                    ElseIf Qtr2TA > 0 Then
                        tMastList(2) = FormatAmount(Qtr2TA, 2)
                        If Len(Trim(Throw_Total_Footer(2))) = 0 Then Throw_Total_Footer(2) = 0
                        Throw_Total_Footer(2) = FormatAmount(Throw_Total_Footer(2) + Qtr2TA, 2)
                    Else
                        tMastList(2) = ""
                    End If
                End If
                ' Qtr3 uses cells and footer slots 5 and 6, or slot 3 without quantities.
                If ReportFilters(3) = "Y" Then
                    If Qtr3TQ < 0 Or Qtr3TA < 0 Then
                        tMastList(5) = FormatAmount(Qtr3TQ * -1, 2)
                        If Len(Trim(Throw_Total_Footer(5))) = 0 Then Throw_Total_Footer(5) = 0
                        Throw_Total_Footer(5) = FormatAmount(Throw_Total_Footer(5) + Qtr3TQ * -1, 2)

                        tMastList(6) = FormatAmount(Qtr3TA * -1, 2)
                        If Len(Trim(Throw_Total_Footer(6))) = 0 Then Throw_Total_Footer(6) = 0
                        Throw_Total_Footer(6) = FormatAmount(Throw_Total_Footer(6) + Qtr3TA * -1, 2)

                    ElseIf Qtr3TQ > 0 Or Qtr3TA > 0 Then
                        tMastList(5) = FormatAmount(Qtr3TQ, 2)
                        If Len(Trim(Throw_Total_Footer(5))) = 0 Then Throw_Total_Footer(5) = 0
                        Throw_Total_Footer(5) = FormatAmount(Throw_Total_Footer(5) + Qtr3TQ, 2)

                        tMastList(6) = FormatAmount(Qtr3TA, 2)
                        If Len(Trim(Throw_Total_Footer(6))) = 0 Then Throw_Total_Footer(6) = 0
                        Throw_Total_Footer(6) = FormatAmount(Throw_Total_Footer(6) + Qtr3TA, 2)

                    Else
                        tMastList(5) = ""
                        tMastList(6) = ""
                    End If
                Else
                    If Qtr3TA < 0 Then
                        tMastList(3) = FormatAmount(Qtr3TA * -1, 2)
                        If Len(Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0
                        Throw_Total_Footer(3) = FormatAmount(Throw_Total_Footer(3) + Qtr3TA * -1, 2)
                    ElseIf Qtr3TA > 0 Then
                        tMastList(3) = FormatAmount(Qtr3TA, 2)
                        If Len(Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0
                        Throw_Total_Footer(3) = FormatAmount(Throw_Total_Footer(3) + Qtr3TA, 2)
                    Else
                        tMastList(3) = ""
                    End If
                End If
                ' Qtr4 uses cells and footer slots 7 and 8, or slot 4 without quantities.
                If ReportFilters(3) = "Y" Then

                    If Qtr4TQ < 0 Or Qtr4TA < 0 Then
                        tMastList(7) = FormatAmount(Qtr4TQ * -1, 2)
                        If Len(Trim(Throw_Total_Footer(7))) = 0 Then Throw_Total_Footer(7) = 0
                        Throw_Total_Footer(7) = FormatAmount(Throw_Total_Footer(7) + Qtr4TQ * -1, 2)

                        tMastList(8) = FormatAmount(Qtr4TA * -1, 2)
                        If Len(Trim(Throw_Total_Footer(8))) = 0 Then Throw_Total_Footer(8) = 0
                        Throw_Total_Footer(8) = FormatAmount(Throw_Total_Footer(8) + Qtr4TA * -1, 2)

                    ElseIf Qtr4TQ > 0 Or Qtr4TA > 0 Then
                        tMastList(7) = FormatAmount(Qtr4TQ, 2)
                        If Len(Trim(Throw_Total_Footer(7))) = 0 Then Throw_Total_Footer(7) = 0
                        Throw_Total_Footer(7) = FormatAmount(Throw_Total_Footer(7) + Qtr4TQ, 2)

                        tMastList(8) = FormatAmount(Qtr4TA, 2)
                        If Len(Trim(Throw_Total_Footer(8))) = 0 Then Throw_Total_Footer(8) = 0
                        Throw_Total_Footer(8) = FormatAmount(Throw_Total_Footer(8) + Qtr4TA, 2)

                    Else
                        tMastList(7) = ""
                        tMastList(8) = ""
                    End If
                Else
                    If Qtr4TA < 0 Then
                        tMastList(4) = FormatAmount(Qtr4TA * -1, 2)
                        If Len(Trim(Throw_Total_Footer(4))) = 0 Then Throw_Total_Footer(4) = 0
                        Throw_Total_Footer(4) = FormatAmount(Throw_Total_Footer(4) + Qtr4TA * -1, 2)
                    ElseIf Qtr4TA > 0 Then
                        tMastList(4) = FormatAmount(Qtr4TA, 2)
                        If Len(Trim(Throw_Total_Footer(4))) = 0 Then Throw_Total_Footer(4) = 0
                        Throw_Total_Footer(4) = FormatAmount(Throw_Total_Footer(4) + Qtr4TA, 2)
                    Else
                        tMastList(4) = ""
                    End If
                End If
                ' The yearly totals follow the same sign and blank rules and go to cells 9 and 10,
                ' or 5 without quantities. Since each month row was added both to a quarter and to
                ' the total, these equal the sum of the four quarters.
                If ReportFilters(3) = "Y" Then
                    If TotalQ < 0 Or TotalA < 0 Then

                        tMastList(9) = FormatAmount(TotalQ * -1, 2)
                        If Len(Trim(Throw_Total_Footer(9))) = 0 Then Throw_Total_Footer(9) = 0
                        Throw_Total_Footer(9) = FormatAmount(Throw_Total_Footer(9) + TotalQ * -1, 2)

                        tMastList(10) = FormatAmount(TotalA * -1, 2)
                        If Len(Trim(Throw_Total_Footer(10))) = 0 Then Throw_Total_Footer(10) = 0
                        Throw_Total_Footer(10) = FormatAmount(Throw_Total_Footer(10) + TotalA * -1, 2)

                    ElseIf TotalQ > 0 Or TotalA > 0 Then
                        tMastList(9) = FormatAmount(TotalQ, 2)
                        If Len(Trim(Throw_Total_Footer(9))) = 0 Then Throw_Total_Footer(9) = 0
                        Throw_Total_Footer(9) = FormatAmount(Throw_Total_Footer(9) + TotalQ, 2)

                        tMastList(10) = FormatAmount(TotalA, 2)
                        If Len(Trim(Throw_Total_Footer(10))) = 0 Then Throw_Total_Footer(10) = 0
                        Throw_Total_Footer(10) = FormatAmount(Throw_Total_Footer(10) + TotalA, 2)

                    Else

                        tMastList(9) = ""
                        tMastList(10) = ""
                    End If
                Else
                    If TotalA < 0 Then
                        tMastList(5) = FormatAmount(TotalA * -1, 2)
                        If Len(Trim(Throw_Total_Footer(5))) = 0 Then Throw_Total_Footer(5) = 0
                        Throw_Total_Footer(5) = FormatAmount(Throw_Total_Footer(5) + TotalA * -1, 2)
                    ElseIf TotalA > 0 Then
                        tMastList(5) = FormatAmount(TotalA, 2)
                        If Len(Trim(Throw_Total_Footer(5))) = 0 Then Throw_Total_Footer(5) = 0
                        Throw_Total_Footer(5) = FormatAmount(Throw_Total_Footer(5) + TotalA, 2)
                    Else
                        tMastList(5) = ""
                    End If
                End If

                ' The first array element becomes the item text and the rest become subitems in
                ' order, so cell index n lines up with column n.
                lvi = New System.Windows.Forms.ListViewItem(tMastList)

                ' The tag carries the handler key, the group name and each filter value, every
                ' part followed by ";". Example: group "Group A" with filters N, "", Y, Y gives
                ' "onclickPartywiseGrpQtrSaleAnalysis;Group A;N;;Y;Y;".
                lvi.Tag = "onclickPartywiseGrpQtrSaleAnalysis;" & GetRecordSet.Fields("nme").Value & ";"
                For imyFil As Integer = 0 To ReportFilters.Count - 1
                    lvi.Tag = lvi.Tag & ReportFilters(imyFil) & ";"
                Next

                MastList.Items.Add(lvi)
            Else
                ' Zero rows are dropped here: only groups with a non-zero yearly quantity or
                ' amount are shown and added to the footer. The formatting below repeats the block
                ' above, so a change to one must also be made to the other.
                If TotalQ <> 0 Or TotalA <> 0 Then
                    tMastList(0) = GetRecordSet.Fields("nme").Value


                    If ReportFilters(3) = "Y" Then
                        If Qtr1TQ < 0 Or Qtr1TA < 0 Then
                            tMastList(1) = FormatAmount(Qtr1TQ * -1, 2)
                            If Len(Trim(Throw_Total_Footer(1))) = 0 Then Throw_Total_Footer(1) = 0
                            Throw_Total_Footer(1) = FormatAmount(Throw_Total_Footer(1) + Qtr1TQ * -1, 2)

                            tMastList(2) = FormatAmount(Qtr1TA * -1, 2)
                            If Len(Trim(Throw_Total_Footer(2))) = 0 Then Throw_Total_Footer(2) = 0
                            Throw_Total_Footer(2) = FormatAmount(Throw_Total_Footer(2) + Qtr1TA * -1, 2)
                        ElseIf Qtr1TQ > 0 Or Qtr1TA > 0 Then
                            tMastList(1) = FormatAmount(Qtr1TQ, 2)
                            If Len(Trim(Throw_Total_Footer(1))) = 0 Then Throw_Total_Footer(1) = 0
                            Throw_Total_Footer(1) = FormatAmount(Throw_Total_Footer(1) + Qtr1TQ, 2)

                            tMastList(2) = FormatAmount(Qtr1TA, 2)
                            If Len(Trim(Throw_Total_Footer(2))) = 0 Then Throw_Total_Footer(2) = 0
                            Throw_Total_Footer(2) = FormatAmount(Throw_Total_Footer(2) + Qtr1TA, 2)
                        Else
                            tMastList(1) = ""
                            tMastList(2) = ""
                        End If
                    Else
                        If Qtr1TA < 0 Then
                            tMastList(1) = FormatAmount(Qtr1TA * -1, 2)
                            If Len(Trim(Throw_Total_Footer(1))) = 0 Then Throw_Total_Footer(1) = 0
                            Throw_Total_Footer(1) = FormatAmount(Throw_Total_Footer(1) + Qtr1TA * -1, 2)
                        ElseIf Qtr1TA > 0 Then
                            tMastList(1) = FormatAmount(Qtr1TA, 2)
                            If Len(Trim(Throw_Total_Footer(1))) = 0 Then Throw_Total_Footer(1) = 0
                            Throw_Total_Footer(1) = FormatAmount(Throw_Total_Footer(1) + Qtr1TA, 2)
                        Else
                            tMastList(1) = ""
                        End If
                    End If

                    If ReportFilters(3) = "Y" Then

                        If Qtr2TQ < 0 Or Qtr2TA < 0 Then
                            tMastList(3) = FormatAmount(Qtr2TQ * -1, 2)
                            If Len(Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0
                            Throw_Total_Footer(3) = FormatAmount(Throw_Total_Footer(3) + Qtr2TQ * -1, 2)

                            tMastList(4) = FormatAmount(Qtr2TA * -1, 2)
                            If Len(Trim(Throw_Total_Footer(4))) = 0 Then Throw_Total_Footer(4) = 0
                            Throw_Total_Footer(4) = FormatAmount(Throw_Total_Footer(4) + Qtr2TA * -1, 2)
                        ElseIf Qtr2TQ > 0 Or Qtr2TA > 0 Then
                            tMastList(3) = FormatAmount(Qtr2TQ, 2)
                            If Len(Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0
                            Throw_Total_Footer(3) = FormatAmount(Throw_Total_Footer(3) + Qtr2TQ, 2)

                            tMastList(4) = FormatAmount(Qtr2TA, 2)
                            If Len(Trim(Throw_Total_Footer(4))) = 0 Then Throw_Total_Footer(4) = 0
                            Throw_Total_Footer(4) = FormatAmount(Throw_Total_Footer(4) + Qtr2TA, 2)

                        Else
                            tMastList(3) = ""
                            tMastList(4) = ""
                        End If
                    Else
                        If Qtr2TA < 0 Then
                            tMastList(2) = FormatAmount(Qtr2TA * -1, 2)
                            If Len(Trim(Throw_Total_Footer(2))) = 0 Then Throw_Total_Footer(2) = 0
                            Throw_Total_Footer(2) = FormatAmount(Throw_Total_Footer(2) + Qtr2TA * -1, 2)
                        ElseIf Qtr2TA > 0 Then
                            tMastList(2) = FormatAmount(Qtr2TA, 2)
                            If Len(Trim(Throw_Total_Footer(2))) = 0 Then Throw_Total_Footer(2) = 0
                            Throw_Total_Footer(2) = FormatAmount(Throw_Total_Footer(2) + Qtr2TA, 2)
                        Else
                            tMastList(2) = ""
                        End If
                    End If
                    If ReportFilters(3) = "Y" Then
                        If Qtr3TQ < 0 Or Qtr3TA < 0 Then
                            tMastList(5) = FormatAmount(Qtr3TQ * -1, 2)
                            If Len(Trim(Throw_Total_Footer(5))) = 0 Then Throw_Total_Footer(5) = 0
                            Throw_Total_Footer(5) = FormatAmount(Throw_Total_Footer(5) + Qtr3TQ * -1, 2)

                            tMastList(6) = FormatAmount(Qtr3TA * -1, 2)
                            If Len(Trim(Throw_Total_Footer(6))) = 0 Then Throw_Total_Footer(6) = 0
                            Throw_Total_Footer(6) = FormatAmount(Throw_Total_Footer(6) + Qtr3TA * -1, 2)

                        ElseIf Qtr3TQ > 0 Or Qtr3TA > 0 Then
                            tMastList(5) = FormatAmount(Qtr3TQ, 2)
                            If Len(Trim(Throw_Total_Footer(5))) = 0 Then Throw_Total_Footer(5) = 0
                            Throw_Total_Footer(5) = FormatAmount(Throw_Total_Footer(5) + Qtr3TQ, 2)

                            tMastList(6) = FormatAmount(Qtr3TA, 2)
                            If Len(Trim(Throw_Total_Footer(6))) = 0 Then Throw_Total_Footer(6) = 0
                            Throw_Total_Footer(6) = FormatAmount(Throw_Total_Footer(6) + Qtr3TA, 2)

                        Else
                            tMastList(5) = ""
                            tMastList(6) = ""
                        End If
                    Else
                        If Qtr3TA < 0 Then
                            tMastList(3) = FormatAmount(Qtr3TA * -1, 2)
                            If Len(Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0
                            Throw_Total_Footer(3) = FormatAmount(Throw_Total_Footer(3) + Qtr3TA * -1, 2)
                        ElseIf Qtr3TA > 0 Then
                            tMastList(3) = FormatAmount(Qtr3TA, 2)
                            If Len(Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0
                            Throw_Total_Footer(3) = FormatAmount(Throw_Total_Footer(3) + Qtr3TA, 2)
                        Else
                            tMastList(3) = ""
                        End If
                    End If
                    If ReportFilters(3) = "Y" Then

                        If Qtr4TQ < 0 Or Qtr4TA < 0 Then
                            tMastList(7) = FormatAmount(Qtr4TQ * -1, 2)
                            If Len(Trim(Throw_Total_Footer(7))) = 0 Then Throw_Total_Footer(7) = 0
                            Throw_Total_Footer(7) = FormatAmount(Throw_Total_Footer(7) + Qtr4TQ * -1, 2)

                            tMastList(8) = FormatAmount(Qtr4TA * -1, 2)
                            If Len(Trim(Throw_Total_Footer(8))) = 0 Then Throw_Total_Footer(8) = 0
                            Throw_Total_Footer(8) = FormatAmount(Throw_Total_Footer(8) + Qtr4TA * -1, 2)

                        ElseIf Qtr4TQ > 0 Or Qtr4TA > 0 Then
                            tMastList(7) = FormatAmount(Qtr4TQ, 2)
                            If Len(Trim(Throw_Total_Footer(7))) = 0 Then Throw_Total_Footer(7) = 0
                            Throw_Total_Footer(7) = FormatAmount(Throw_Total_Footer(7) + Qtr4TQ, 2)

                            tMastList(8) = FormatAmount(Qtr4TA, 2)
                            If Len(Trim(Throw_Total_Footer(8))) = 0 Then Throw_Total_Footer(8) = 0
                            Throw_Total_Footer(8) = FormatAmount(Throw_Total_Footer(8) + Qtr4TA, 2)

                        Else
                            tMastList(7) = ""
                            tMastList(8) = ""
                        End If
                    Else
                        If Qtr4TA < 0 Then
                            tMastList(4) = FormatAmount(Qtr4TA * -1, 2)
                            If Len(Trim(Throw_Total_Footer(4))) = 0 Then Throw_Total_Footer(4) = 0
                            Throw_Total_Footer(4) = FormatAmount(Throw_Total_Footer(4) + Qtr4TA * -1, 2)
                        ElseIf Qtr4TA > 0 Then
                            tMastList(4) = FormatAmount(Qtr4TA, 2)
                            If Len(Trim(Throw_Total_Footer(4))) = 0 Then Throw_Total_Footer(4) = 0
                            Throw_Total_Footer(4) = FormatAmount(Throw_Total_Footer(4) + Qtr4TA, 2)
                        Else
                            tMastList(4) = ""
                        End If
                    End If
                    If ReportFilters(3) = "Y" Then
                        If TotalQ < 0 Or TotalA < 0 Then

                            tMastList(9) = FormatAmount(TotalQ * -1, 2)
                            If Len(Trim(Throw_Total_Footer(9))) = 0 Then Throw_Total_Footer(9) = 0
                            Throw_Total_Footer(9) = FormatAmount(Throw_Total_Footer(9) + TotalQ * -1, 2)

                            tMastList(10) = FormatAmount(TotalA * -1, 2)
                            If Len(Trim(Throw_Total_Footer(10))) = 0 Then Throw_Total_Footer(10) = 0
                            Throw_Total_Footer(10) = FormatAmount(Throw_Total_Footer(10) + TotalA * -1, 2)

                        ElseIf TotalQ > 0 Or TotalA > 0 Then
                            tMastList(9) = FormatAmount(TotalQ, 2)
                            If Len(Trim(Throw_Total_Footer(9))) = 0 Then Throw_Total_Footer(9) = 0
                            Throw_Total_Footer(9) = FormatAmount(Throw_Total_Footer(9) + TotalQ, 2)

                            tMastList(10) = FormatAmount(TotalA, 2)
                            If Len(Trim(Throw_Total_Footer(10))) = 0 Then Throw_Total_Footer(10) = 0
                            Throw_Total_Footer(10) = FormatAmount(Throw_Total_Footer(10) + TotalA, 2)

                        Else

                            tMastList(9) = ""
                            tMastList(10) = ""
                        End If
                    Else
                        If TotalA < 0 Then
                            tMastList(5) = FormatAmount(TotalA * -1, 2)
                            If Len(Trim(Throw_Total_Footer(5))) = 0 Then Throw_Total_Footer(5) = 0
                            Throw_Total_Footer(5) = FormatAmount(Throw_Total_Footer(5) + TotalA * -1, 2)
                        ElseIf TotalA > 0 Then
                            tMastList(5) = FormatAmount(TotalA, 2)
                            If Len(Trim(Throw_Total_Footer(5))) = 0 Then Throw_Total_Footer(5) = 0
                            Throw_Total_Footer(5) = FormatAmount(Throw_Total_Footer(5) + TotalA, 2)
                        Else
                            tMastList(5) = ""
                        End If
                    End If

                    ' Built and tagged exactly as in the branch that keeps zero rows, so a click
                    ' handler reading the tag sees the same format either way.
                    lvi = New System.Windows.Forms.ListViewItem(tMastList)

                    lvi.Tag = "onclickPartywiseGrpQtrSaleAnalysis;" & GetRecordSet.Fields("nme").Value & ";"
                    For imyFil As Integer = 0 To ReportFilters.Count - 1
                        lvi.Tag = lvi.Tag & ReportFilters(imyFil) & ";"
                    Next

                    MastList.Items.Add(lvi)
                End If
            End If
            ' Moves to the next group whether or not a row was added for this one.
            GetRecordSet.MoveNext()
        Loop
        ' Also reached when the loop left early because reportAbort was raised.
        GetRecordSet.Close()
        ' After a full build or an early stop, the end state matches the stop path: reportAbort is
        ' left True, tmpentercnt is set, the bar is hidden and pending UI messages are processed.
        tmpentercnt = True
        reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub

End Class
