' Builds an ageing view of one account's receivable bill references in a ListView: one row per
' debit reference, with its pending amount placed in the day-range column that matches its age.
' The method reads the filter list, lays out six fixed columns plus one column per configured slab
' and a final open-ended column, queries masteropening, then walks the recordset filling rows and
' running footer totals in Throw_Total_Footer. The slab bounds and count in AppGlobals drive both
' the column layout and the bucketing. reportAbort and tmpentercnt signal cancellation and
' completion, and the by-reference ReportReload flag lets a later call cancel instead of
' rebuilding.
Partial Public Class OutStandRepModule

    ''' <summary>
    ''' ReportFilters is read by position: 0 is the account name, 1 picks the age basis ("B" for
    ''' bill date, anything else for due date), 2 and 3 bound the bill date range, and 4 is the
    ''' as-on date used both in the header and as the end point of every age calculation.
    ''' </summary>
    Public Sub LoadOnEnterAgeingReceivables(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, _
                                             ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim gRecNo As Long
        ' With the refresh box ticked and a load already marked as started, the call acts as a
        ' cancel. It raises reportAbort so a running loop below stops at its next record, hides
        ' the progress bar and returns without touching the list.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            Exit Sub
        End If
        ' Set before any work so that a second call arriving while this one is still pumping
        ' messages takes the cancel branch above.
        ReportReload = True
        LableHading.Text = "Ageing (Receivables)"
        ' Both rows and columns are cleared because the number of slab columns can differ between
        ' runs.
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()
        Call DisplayFooters(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        ' Sixteen slots, of which indexes 0 to 13 are reset per row. Column index equals array
        ' index, so slab cells start at index 6.
        Dim ListData(15) As String
        Dim ItemX As ListViewItem
        Dim DiffDays As Object
        ' RepVar holds the ten slab bounds as start/end pairs: slab k uses RepVar(2k-2) as its
        ' lower bound and RepVar(2k-1) as its upper bound, both inclusive.
        Dim RepVar(10)

        ' These six columns occupy indexes 0 to 5 and match ListData(0) to ListData(5) and
        ' Throw_Total_Footer(4) and (5) below.
        MastList.Columns.Add("Ref. No.", 150, HorizontalAlignment.Left)
        MastList.Columns.Add("Type", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("Due Date", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("Total Amt.", 120, HorizontalAlignment.Right)
        MastList.Columns.Add("Pending Amt", 120, HorizontalAlignment.Right)

        RepVar(0) = AppGlobals.StartSlab1
        RepVar(1) = AppGlobals.EndSlab1
        RepVar(2) = AppGlobals.StartSlab2
        RepVar(3) = AppGlobals.EndSlab2
        RepVar(4) = AppGlobals.StartSlab3
        RepVar(5) = AppGlobals.EndSlab3
        RepVar(6) = AppGlobals.StartSlab4
        RepVar(7) = AppGlobals.EndSlab4
        RepVar(8) = AppGlobals.StartSlab5
        RepVar(9) = AppGlobals.EndSlab5

        ' Adds NoOfSlab closed ranges and then one open column that starts one day after the last
        ' range ends. With two slabs of 0-30 and 31-60, the headers are "(0-30) Days", "(31-60)
        ' Days" and "(>= 61) Days". A NoOfSlab outside 1 to 5 adds no age columns at all.
        If AppGlobals.NoOfSlab = 1 Then
            MastList.Columns.Add("(" & AppGlobals.StartSlab1 & "-" & AppGlobals.EndSlab1 & ") Days", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("(>= " & AppGlobals.EndSlab1 + 1 & ") Days", 100, HorizontalAlignment.Right)
        ElseIf AppGlobals.NoOfSlab = 2 Then
            MastList.Columns.Add("(" & AppGlobals.StartSlab1 & "-" & AppGlobals.EndSlab1 & ") Days", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("(" & AppGlobals.StartSlab2 & "-" & AppGlobals.EndSlab2 & ") Days", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("(>= " & AppGlobals.EndSlab2 + 1 & ") Days", 100, HorizontalAlignment.Right)
        ElseIf AppGlobals.NoOfSlab = 3 Then
            MastList.Columns.Add("(" & AppGlobals.StartSlab1 & "-" & AppGlobals.EndSlab1 & ") Days", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("(" & AppGlobals.StartSlab2 & "-" & AppGlobals.EndSlab2 & ") Days", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("(" & AppGlobals.StartSlab3 & "-" & AppGlobals.EndSlab3 & ") Days", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("(>= " & AppGlobals.EndSlab3 + 1 & ") Days", 100, HorizontalAlignment.Right)
        ElseIf AppGlobals.NoOfSlab = 4 Then
            MastList.Columns.Add("(" & AppGlobals.StartSlab1 & "-" & AppGlobals.EndSlab1 & ") Days", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("(" & AppGlobals.StartSlab2 & "-" & AppGlobals.EndSlab2 & ") Days", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("(" & AppGlobals.StartSlab3 & "-" & AppGlobals.EndSlab3 & ") Days", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("(" & AppGlobals.StartSlab4 & "-" & AppGlobals.EndSlab4 & ") Days", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("(>= " & AppGlobals.EndSlab4 + 1 & ") Days", 100, HorizontalAlignment.Right)
        ElseIf AppGlobals.NoOfSlab = 5 Then
            MastList.Columns.Add("(" & AppGlobals.StartSlab1 & "-" & AppGlobals.EndSlab1 & ") Days", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("(" & AppGlobals.StartSlab2 & "-" & AppGlobals.EndSlab2 & ") Days", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("(" & AppGlobals.StartSlab3 & "-" & AppGlobals.EndSlab3 & ") Days", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("(" & AppGlobals.StartSlab4 & "-" & AppGlobals.EndSlab4 & ") Days", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("(" & AppGlobals.StartSlab5 & "-" & AppGlobals.EndSlab5 & ") Days", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("(>= " & AppGlobals.EndSlab5 + 1 & ") Days", 100, HorizontalAlignment.Right)
        End If
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True

        Call SetListViewColor("OnEnterAgeingReceivables", MastList)

        ' The account name is shown as typed in the filter; the same text is turned into a master
        ' code for the query.
        Lbl_Header2.Text = "AccountName : " & ReportFilters(0)

        ' Dates are shown through GetEnglishDate when the company uses the English date type,
        ' otherwise as dd-MM-yyyy; every date cell below follows the same rule.
        If AppGlobals.Comp_CompanyDateType = gEnglishDate Then
            Lbl_Header3.Text = "From : " & GetEnglishDate(ReportFilters(2)) & " To : " & GetEnglishDate(ReportFilters(3)) & ""
        Else
            Lbl_Header3.Text = "From : " & Format(CDate(ReportFilters(2)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(3)), "dd-MM-yyyy") & ""
        End If

        If AppGlobals.Comp_CompanyDateType = gEnglishDate Then
            Lbl_Header5.Text = "Report as on : " & GetEnglishDate(ReportFilters(4))
        Else
            Lbl_Header5.Text = "Report as on : " & Format(CDate(ReportFilters(4)), "dd-MM-yyyy")
        End If

        ' Each selected row is one debit entry of masteropening, with the account name looked up
        ' from master1 and the series code from tran1 through correlated subqueries.
        Dim Sql = "select mastercode,vchcode,vchtype,refno,dated,duedate,debitamt,(select name from master1 as m where m.code=masteropening.mastercode) as name" & _
            ",(select seriescode from tran1 where vchcode=masteropening.vchcode) as seri"
        ' The pending amount is the sum of amount over all masteropening rows sharing this row's
        ' refno, mastercode and refcode. This nets later adjustments against the original debit,
        ' so pending can be smaller than debitamt.
        Sql = Sql & ",(select sum(m.amount) from masteropening as m where m.refno=masteropening.refno and m.mastercode=masteropening.mastercode and m.refcode=masteropening.refcode) as pending"
        ' Only positive debits whose method is one of the four listed reference kinds are
        ' included, and only for the master code resolved from the account name.
        Sql = Sql & " from masteropening where debitamt>0 and method in('new ref.','Adj. Ref.','Append Ref.','Advance') and mastercode=" & MasterData.MasterName2Code(ReportFilters(0), 2, 0) & " "
        ' The range bounds apply to the bill date and are inclusive at both ends; the as-on date
        ' plays no part in selection, only in ageing.
        Sql = Sql & " and dated >= " & AdoFormatDate(CDate(ReportFilters(2)), 0, False) & _
            " and dated <= " & AdoFormatDate(CDate(ReportFilters(3)), 0, False) & ""

        Dim AgeingRS As New ADODB.Recordset
        AgeingRS = QueryExecutor.RunSqlQueryReturn(Sql, 1)
        ' gRecNo counts from 1 so the bar reaches 100 on the last record. With four records the
        ' values are 25, 50, 75 and 100.
        gRecNo = 1
        DiffDays = 0
        Do While AgeingRS.EOF = False
            ' Checked once per record, so a cancel takes effect between rows. This exit closes the
            ' recordset but leaves the progress bar visible and tmpentercnt unchanged. It also
            ' means a run entered with reportAbort already True stops at the first record.
            If AppGlobals.reportAbort = True Then
                AgeingRS.Close()
                Exit Sub
            End If
            PrgressBar.Value = (gRecNo / AgeingRS.RecordCount) * 100
            gRecNo = gRecNo + 1
            ' Blanks are reset on every pass because the array is reused; without this a slab
            ' amount from an earlier row would reappear in a later row's empty age columns.
            ListData(0) = " "
            ListData(1) = " "
            ListData(2) = " "
            ListData(3) = " "
            ListData(4) = " "
            ListData(5) = " "
            ListData(6) = " "
            ListData(7) = " "
            ListData(8) = " "
            ListData(9) = " "
            ListData(10) = " "
            ListData(11) = " "
            ListData(12) = " "
            ListData(13) = " "

            ListData(0) = AgeingRS.Fields("refno").Value
            ' A voucher type of 0 marks an opening entry and is labelled "Opn"; any other type is
            ' turned into its short name.
            If AgeingRS.Fields("vchtype").Value = 0 Then
                ListData(1) = "Opn"
            Else
                ListData(1) = (MasterData.Vchtype2ShortName(AgeingRS.Fields("vchtype").Value))
            End If

            If AppGlobals.Comp_CompanyDateType = gEnglishDate Then
                ListData(2) = GetEnglishDate(AgeingRS.Fields("dated").Value)
            Else
                ListData(2) = Format(AgeingRS.Fields("dated").Value, "dd-MM-yyyy")
            End If

            If AppGlobals.Comp_CompanyDateType = gEnglishDate Then
                ListData(3) = GetEnglishDate(AgeingRS.Fields("duedate").Value)
            Else
                ListData(3) = Format(AgeingRS.Fields("duedate").Value, "dd-MM-yyyy")
            End If

            ' The cell uses the company's currency decimal places, while the running total below
            ' is kept at two decimals.
            ListData(4) = NumberToWords.FormatThePaise(AgeingRS.Fields("debitamt").Value, Company.CurrencyDecimalPlace)
            ' Footer totals are stored as formatted strings. A blank slot is treated as zero, then
            ' the string is parsed, the row's amount added and the result reformatted. The totals
            ' build on whatever the array holds on entry.
            If Len(Trim(Throw_Total_Footer(4))) = 0 Then Throw_Total_Footer(4) = 0
            Throw_Total_Footer(4) = NumberToWords.FormatThePaise(CDbl(Throw_Total_Footer(4)) + CDbl(AgeingRS.Fields("debitamt").Value), 2)

            ListData(5) = NumberToWords.FormatThePaise(AgeingRS.Fields("pending").Value, Company.CurrencyDecimalPlace)
            If Len(Trim(Throw_Total_Footer(5))) = 0 Then Throw_Total_Footer(5) = 0
            Throw_Total_Footer(5) = NumberToWords.FormatThePaise(CDbl(Throw_Total_Footer(5)) + CDbl(AgeingRS.Fields("pending").Value), 2)
            Dim ReportAsOnDate As DateTime

            ' The age is measured from the bill date when filter 1 is "B" and from the due date
            ' otherwise.
            If ReportFilters(1) = "B" Then
                ReportAsOnDate = CDate(AgeingRS.Fields("dated").Value)
            Else
                ReportAsOnDate = CDate(AgeingRS.Fields("Duedate").Value)
            End If

            ' Whole days from the chosen date to the as-on date. A due date 45 days before the
            ' as-on date gives 45; a date after the as-on date gives a negative count.
            DiffDays = DateDiff(DateInterval.Day, ReportAsOnDate, CDate(ReportFilters(4)))
            ' Only the first matching range is used, so a row's pending amount lands in at most
            ' one age column. A count below the first lower bound, or in a gap between ranges,
            ' matches no branch and leaves every age cell of the row blank and the age totals
            ' unchanged.
            If AppGlobals.NoOfSlab = 1 Then
                ' With one slab of 0-30, a 12-day-old bill goes to column 6 and a 40-day-old bill
                ' to column 7.
                If DiffDays >= RepVar(0) And DiffDays <= RepVar(1) Then
                    ListData(6) = NumberToWords.FormatThePaise(AgeingRS.Fields("Pending").Value, Company.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(6))) = 0 Then Throw_Total_Footer(6) = 0
                    Throw_Total_Footer(6) = NumberToWords.FormatThePaise(CDbl(Throw_Total_Footer(6)) + CDbl(AgeingRS.Fields("Pending").Value), 2)
                ElseIf DiffDays >= RepVar(1) + 1 Then
                    ListData(7) = NumberToWords.FormatThePaise(AgeingRS.Fields("Pending").Value, Company.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(7))) = 0 Then Throw_Total_Footer(7) = 0
                    Throw_Total_Footer(7) = NumberToWords.FormatThePaise(CDbl(Throw_Total_Footer(7)) + CDbl(AgeingRS.Fields("Pending").Value), 2)
                End If
            ElseIf AppGlobals.NoOfSlab = 2 Then
                ' Two slabs use columns 6 and 7 for the ranges and column 8 for the open tail.
                ' With 0-30 and 31-60, an age of 45 fills column 7 and an age of 75 fills column
                ' 8.
                If DiffDays >= RepVar(0) And DiffDays <= RepVar(1) Then
                    ListData(6) = NumberToWords.FormatThePaise(AgeingRS.Fields("Pending").Value, Company.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(6))) = 0 Then Throw_Total_Footer(6) = 0
                    Throw_Total_Footer(6) = NumberToWords.FormatThePaise(CDbl(Throw_Total_Footer(6)) + CDbl(AgeingRS.Fields("Pending").Value), 2)
                ElseIf DiffDays >= RepVar(2) And DiffDays <= RepVar(3) Then
                    ListData(7) = NumberToWords.FormatThePaise(AgeingRS.Fields("Pending").Value, Company.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(7))) = 0 Then Throw_Total_Footer(7) = 0
                    Throw_Total_Footer(7) = NumberToWords.FormatThePaise(CDbl(Throw_Total_Footer(7)) + CDbl(AgeingRS.Fields("Pending").Value), 2)
                ElseIf DiffDays >= RepVar(3) + 1 Then
                    ListData(8) = NumberToWords.FormatThePaise(AgeingRS.Fields("Pending").Value, Company.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(8))) = 0 Then Throw_Total_Footer(8) = 0
                    Throw_Total_Footer(8) = NumberToWords.FormatThePaise(CDbl(Throw_Total_Footer(8)) + CDbl(AgeingRS.Fields("Pending").Value), 2)
                End If
            ElseIf AppGlobals.NoOfSlab = 3 Then
                ' The pattern continues: slab k always fills column 5 + k, and the open column is
                ' 6 + NoOfSlab. The tail test uses the last range's upper bound plus one, which
                ' matches the header built earlier.
                If DiffDays >= RepVar(0) And DiffDays <= RepVar(1) Then
                    ListData(6) = NumberToWords.FormatThePaise(AgeingRS.Fields("Pending").Value, Company.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(6))) = 0 Then Throw_Total_Footer(6) = 0
                    Throw_Total_Footer(6) = NumberToWords.FormatThePaise(CDbl(Throw_Total_Footer(6)) + CDbl(AgeingRS.Fields("Pending").Value), 2)
                ElseIf DiffDays >= RepVar(2) And DiffDays <= RepVar(3) Then
                    ListData(7) = NumberToWords.FormatThePaise(AgeingRS.Fields("Pending").Value, Company.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(7))) = 0 Then Throw_Total_Footer(7) = 0
                    Throw_Total_Footer(7) = NumberToWords.FormatThePaise(CDbl(Throw_Total_Footer(7)) + CDbl(AgeingRS.Fields("Pending").Value), 2)
                ElseIf DiffDays >= RepVar(4) And DiffDays <= RepVar(5) Then
                    ListData(8) = NumberToWords.FormatThePaise(AgeingRS.Fields("Pending").Value, Company.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(8))) = 0 Then Throw_Total_Footer(8) = 0
                    Throw_Total_Footer(8) = NumberToWords.FormatThePaise(CDbl(Throw_Total_Footer(8)) + CDbl(AgeingRS.Fields("Pending").Value), 2)
                ElseIf DiffDays >= RepVar(5) + 1 Then
                    ListData(9) = NumberToWords.FormatThePaise(AgeingRS.Fields("Pending").Value, Company.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(9))) = 0 Then Throw_Total_Footer(9) = 0
                    Throw_Total_Footer(9) = NumberToWords.FormatThePaise(CDbl(Throw_Total_Footer(9)) + CDbl(AgeingRS.Fields("Pending").Value), 2)
                End If
            ElseIf AppGlobals.NoOfSlab = 4 Then
                If DiffDays >= RepVar(0) And DiffDays <= RepVar(1) Then
                    ListData(6) = NumberToWords.FormatThePaise(AgeingRS.Fields("Pending").Value, Company.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(6))) = 0 Then Throw_Total_Footer(6) = 0
                    Throw_Total_Footer(6) = NumberToWords.FormatThePaise(CDbl(Throw_Total_Footer(6)) + CDbl(AgeingRS.Fields("Pending").Value), 2)
                ElseIf DiffDays >= RepVar(2) And DiffDays <= RepVar(3) Then
                    ListData(7) = NumberToWords.FormatThePaise(AgeingRS.Fields("Pending").Value, Company.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(7))) = 0 Then Throw_Total_Footer(7) = 0
                    Throw_Total_Footer(7) = NumberToWords.FormatThePaise(CDbl(Throw_Total_Footer(7)) + CDbl(AgeingRS.Fields("Pending").Value), 2)
                ElseIf DiffDays >= RepVar(4) And DiffDays <= RepVar(5) Then
                    ListData(8) = NumberToWords.FormatThePaise(AgeingRS.Fields("Pending").Value, Company.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(8))) = 0 Then Throw_Total_Footer(8) = 0
                    Throw_Total_Footer(8) = NumberToWords.FormatThePaise(CDbl(Throw_Total_Footer(8)) + CDbl(AgeingRS.Fields("Pending").Value), 2)
                ElseIf DiffDays >= RepVar(6) And DiffDays <= RepVar(7) Then
                    ListData(9) = NumberToWords.FormatThePaise(AgeingRS.Fields("Pending").Value, Company.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(9))) = 0 Then Throw_Total_Footer(9) = 0
                    Throw_Total_Footer(9) = NumberToWords.FormatThePaise(CDbl(Throw_Total_Footer(9)) + CDbl(AgeingRS.Fields("Pending").Value), 2)
                ElseIf DiffDays >= RepVar(7) + 1 Then
                    ListData(10) = NumberToWords.FormatThePaise(AgeingRS.Fields("Pending").Value, Company.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(10))) = 0 Then Throw_Total_Footer(10) = 0
                    Throw_Total_Footer(10) = NumberToWords.FormatThePaise(CDbl(Throw_Total_Footer(10)) + CDbl(AgeingRS.Fields("Pending").Value), 2)
                End If
            ElseIf AppGlobals.NoOfSlab = 5 Then
                ' Five slabs are the largest layout handled, filling columns 6 to 10 for the
                ' ranges and 11 for the open tail.
                If DiffDays >= RepVar(0) And DiffDays <= RepVar(1) Then
                    ListData(6) = NumberToWords.FormatThePaise(AgeingRS.Fields("Pending").Value, Company.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(6))) = 0 Then Throw_Total_Footer(6) = 0
                    Throw_Total_Footer(6) = NumberToWords.FormatThePaise(CDbl(Throw_Total_Footer(6)) + CDbl(AgeingRS.Fields("Pending").Value), 2)
                ElseIf DiffDays >= RepVar(2) And DiffDays <= RepVar(3) Then
                    ListData(7) = NumberToWords.FormatThePaise(AgeingRS.Fields("Pending").Value, Company.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(7))) = 0 Then Throw_Total_Footer(7) = 0
                    Throw_Total_Footer(7) = NumberToWords.FormatThePaise(CDbl(Throw_Total_Footer(7)) + CDbl(AgeingRS.Fields("Pending").Value), 2)
                ElseIf DiffDays >= RepVar(4) And DiffDays <= RepVar(5) Then
                    ListData(8) = NumberToWords.FormatThePaise(AgeingRS.Fields("Pending").Value, Company.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(8))) = 0 Then Throw_Total_Footer(8) = 0
                    Throw_Total_Footer(8) = NumberToWords.FormatThePaise(CDbl(Throw_Total_Footer(8)) + CDbl(AgeingRS.Fields("Pending").Value), 2)
                ElseIf DiffDays >= RepVar(6) And DiffDays <= RepVar(7) Then
                    ListData(9) = NumberToWords.FormatThePaise(AgeingRS.Fields("Pending").Value, Company.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(9))) = 0 Then Throw_Total_Footer(9) = 0
                    Throw_Total_Footer(9) = NumberToWords.FormatThePaise(CDbl(Throw_Total_Footer(9)) + CDbl(AgeingRS.Fields("Pending").Value), 2)
                ElseIf DiffDays >= RepVar(8) And DiffDays <= RepVar(9) Then
                    ListData(10) = NumberToWords.FormatThePaise(AgeingRS.Fields("Pending").Value, Company.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(10))) = 0 Then Throw_Total_Footer(10) = 0
                    Throw_Total_Footer(10) = NumberToWords.FormatThePaise(CDbl(Throw_Total_Footer(10)) + CDbl(AgeingRS.Fields("Pending").Value), 2)
                ElseIf DiffDays >= RepVar(9) + 1 Then
                    ListData(11) = NumberToWords.FormatThePaise(AgeingRS.Fields("Pending").Value, Company.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(11))) = 0 Then Throw_Total_Footer(11) = 0
                    Throw_Total_Footer(11) = NumberToWords.FormatThePaise(CDbl(Throw_Total_Footer(11)) + CDbl(AgeingRS.Fields("Pending").Value), 2)
                End If
            End If
            ' The ListViewItem takes its cells from the array in order, so the cell positions line
            ' up with the columns added at the top.
            ItemX = New ListViewItem((ListData))
            ' The tag is a semicolon-separated string of a fixed key, two "N" flags, the account
            ' name and the reference number, with a trailing semicolon.
            ItemX.Tag = "BillReferenceDetails" & ";" & "N" & ";" & AgeingRS.Fields("name").Value & ";" & AgeingRS.Fields("refno").Value & ";" & "N" & ";"
            MastList.Items.Add(ItemX)
            AgeingRS.MoveNext()

        Loop
        ' On normal completion reportAbort is also set to True. A later call therefore starts in
        ' the aborted state unless it is cleared elsewhere first.
        AgeingRS.Close()
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub


End Class
