' Builds a monthly sales grid in a ListView for every party under one chosen group. The grid has
' one row per party and, for each month of the books year starting at Comp_BooksFrom, either one
' amount column or a quantity and amount pair. The single method first resets the list, derives
' the column headers from the fiscal start and writes the header labels. It then queries the
' group's parties and runs one month-grouped query per party, spreading each month's figures into
' a Feeder array by month position before adding the party's row. Running column totals build up
' as formatted strings in the caller's Throw_Total_Footer array, whose indexes line up with the
' columns. The early exit, an abort and a normal end all pass through the ExitFor label, and
' Option Strict Off is needed for the late-bound comparisons of ArrayList items and recordset
' field values.
Option Strict Off
Option Explicit On

Partial Public Class MixReport

    ''' <summary>
    ''' The ByRef parameters let the method write straight into the caller's controls and arrays;
    ''' ReportReload and Throw_Total_Footer are assigned here, so the caller sees their new values.
    ''' ReportFilters is read by position: (0) "Y" adds a filter on mastercode2 by the name in (1),
    ''' (3) "Y" or "N" picks quantity-and-amount or amount-only columns, and (4) names the party
    ''' group.
    ''' </summary>
    Public Sub loadSalesPartyGroupWiseStandardMonthly2(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' Compared with "Acc_Model" when the per-party SQL is built, to decide whether the month
        ' column gets an alias.
        Dim ReportType As String = DatabaseHandles.ActiveModel
        ' gAcMast1 does the name-to-code and code-to-name lookups used in the SQL and in each
        ' row's Tag; gdbdefault runs only the party list query.
        Dim gAcMast1 As GALRAZO.MasterService = AppGlobals.MasterData
        Dim gdbdefault As GALRAZO.ExecuteQuery = AppGlobals.QueryExecutor
        Dim tmpint As Long

        ' When the refresh box is ticked and ReportReload is already True, nothing is rebuilt: the
        ' abort flags are set and control jumps to ExitFor. Every full run sets ReportReload to
        ' True just below, so a second call with the box ticked takes this path unless the caller
        ' clears the flag in between.
        If RefreshReport.Checked = True And ReportReload = True Then
            tmpentercnt = True : reportAbort = True
            PrgressBar.Visible = False
            System.Windows.Forms.Application.DoEvents()
            ' Jumping from here skips the Dim of PGRS, so PGRS is still Nothing at ExitFor; that
            ' is why the cleanup there tests for Nothing before reading State.
            GoTo ExitFor
        End If

        ReportReload = True
        LableHading.Text = "Party Group Wise Sales (Monthly)"

        ' Clearing both items and columns means the layout below is rebuilt from scratch on each
        ' run, so switching between "Y" and "N" modes leaves no stale columns behind.
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()

        Call MONTHEND_365(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        ' Both arrays have 13 slots (0 to 12), but only 0 to 11 are filled. Example: with
        ' Comp_BooksFrom on 1 April in an English locale, TitleMonth runs "Apr", "May" ... "Mar"
        ' and TitleMonth_Num runs 4, 5 ... 12, 1, 2, 3, so position k means the k-th month of the
        ' books year whatever its calendar number.
        Dim TitleMonth(12) As Object
        Dim TitleMonth_Num(12) As Object
        Dim FiscalStart_Date As Date = Comp_BooksFrom

        For I As Integer = 0 To 11
            TitleMonth(I) = Mid(MonthName(Month(DateAdd(DateInterval.Month, I, FiscalStart_Date))), 1, 3)
            TitleMonth_Num(I) = Month(DateAdd(DateInterval.Month, I, FiscalStart_Date))
        Next

        ' The column layout fixes the Feeder indexes used later. In "Y" mode, month k takes column
        ' 2k+1 for quantity and 2k+2 for amount, and columns 25 and 26 hold the totals, 27 columns
        ' in all. In "N" mode, month k takes column k+1 and column 13 holds the total, 14 columns
        ' in all. Any other value leaves only the name column.
        MastList.Columns.Add("Account Name", 180, HorizontalAlignment.Left)

        If ReportFilters(3) = "Y" Then
            MastList.Columns.Add(TitleMonth(0) & " Qty.", 70, HorizontalAlignment.Right)
            MastList.Columns.Add("Amt.", 70, HorizontalAlignment.Right)
            MastList.Columns.Add(TitleMonth(1) & " Qty.", 70, HorizontalAlignment.Right)
            MastList.Columns.Add("Amt.", 70, HorizontalAlignment.Right)
            MastList.Columns.Add(TitleMonth(2) & " Qty.", 70, HorizontalAlignment.Right)
            MastList.Columns.Add("Amt.", 70, HorizontalAlignment.Right)
            MastList.Columns.Add(TitleMonth(3) & " Qty.", 70, HorizontalAlignment.Right)
            MastList.Columns.Add("Amt.", 70, HorizontalAlignment.Right)
            MastList.Columns.Add(TitleMonth(4) & " Qty.", 70, HorizontalAlignment.Right)
            MastList.Columns.Add("Amt.", 70, HorizontalAlignment.Right)
            MastList.Columns.Add(TitleMonth(5) & " Qty.", 70, HorizontalAlignment.Right)
            MastList.Columns.Add("Amt.", 70, HorizontalAlignment.Right)
            MastList.Columns.Add(TitleMonth(6) & " Qty.", 70, HorizontalAlignment.Right)
            MastList.Columns.Add("Amt.", 70, HorizontalAlignment.Right)
            MastList.Columns.Add(TitleMonth(7) & " Qty.", 70, HorizontalAlignment.Right)
            MastList.Columns.Add("Amt.", 70, HorizontalAlignment.Right)
            MastList.Columns.Add(TitleMonth(8) & " Qty.", 70, HorizontalAlignment.Right)
            MastList.Columns.Add("Amt.", 70, HorizontalAlignment.Right)
            MastList.Columns.Add(TitleMonth(9) & " Qty.", 70, HorizontalAlignment.Right)
            MastList.Columns.Add("Amt.", 70, HorizontalAlignment.Right)
            MastList.Columns.Add(TitleMonth(10) & " Qty.", 70, HorizontalAlignment.Right)
            MastList.Columns.Add("Amt.", 70, HorizontalAlignment.Right)
            MastList.Columns.Add(TitleMonth(11) & " Qty.", 70, HorizontalAlignment.Right)
            MastList.Columns.Add("Amt.", 70, HorizontalAlignment.Right)
            MastList.Columns.Add("Total Qty", 70, HorizontalAlignment.Right)
            MastList.Columns.Add("Total Amt", 70, HorizontalAlignment.Right)
        ElseIf ReportFilters(3) = "N" Then
            MastList.Columns.Add(TitleMonth(0), 70, HorizontalAlignment.Right)
            MastList.Columns.Add(TitleMonth(1), 70, HorizontalAlignment.Right)
            MastList.Columns.Add(TitleMonth(2), 70, HorizontalAlignment.Right)
            MastList.Columns.Add(TitleMonth(3), 70, HorizontalAlignment.Right)
            MastList.Columns.Add(TitleMonth(4), 70, HorizontalAlignment.Right)
            MastList.Columns.Add(TitleMonth(5), 70, HorizontalAlignment.Right)
            MastList.Columns.Add(TitleMonth(6), 70, HorizontalAlignment.Right)
            MastList.Columns.Add(TitleMonth(7), 70, HorizontalAlignment.Right)
            MastList.Columns.Add(TitleMonth(8), 70, HorizontalAlignment.Right)
            MastList.Columns.Add(TitleMonth(9), 70, HorizontalAlignment.Right)
            MastList.Columns.Add(TitleMonth(10), 70, HorizontalAlignment.Right)
            MastList.Columns.Add(TitleMonth(11), 70, HorizontalAlignment.Right)
            MastList.Columns.Add("Total Amt", 100, HorizontalAlignment.Right)
        End If

        ' Details view is what makes the column headers and the sub-item cells show at all.
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True

        ' Runs after every column exists, and passes this report's key string along with the list.
        Call AutoSizeColumns("SalesPartyGroupWiseStandardMonthly2", MastList)

        ' Holds one row's cell texts, indexed by column. Only slots 0 to 30 are cleared for each
        ' party, and no index above 26 is written.
        Dim Feeder(100) As String
        ' Starts as an empty item; it is replaced by a fresh item for every data row read below.
        Dim subitem As New ListViewItem
        ' Runs again after the columns are built; the two header labels it receives are then
        ' overwritten by the assignments that follow.
        Call MONTHEND_365(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        ' The header mirrors the per-party SQL, which adds the mastercode2 filter only when
        ' ReportFilters(0) is "Y".
        If ReportFilters(0) = "Y" Then
            Lbl_Header4.Text = "Group : " & ReportFilters(4) & " , MC : " & ReportFilters(1)
        Else
            Lbl_Header4.Text = "Group : " & ReportFilters(4) & " , All MCs "
        End If
        Lbl_Header5.Text = "Selected"

        Dim strsql As String

        Dim PGRS As New ADODB.Recordset
        ' Lists masters of type 2 that appear as v150 on tran2 rows with trantype 1 and vchtype 9
        ' or 3, limited to parents matching the code MasterName2Code returns for the group name in
        ' ReportFilters(4). A party listed here can still produce no row, because the per-party
        ' query also applies the date range, the optional MC filter and the non-zero quantity
        ' test.
        strsql = "select code from master1 where mastertype=2 and code in(select v150 from tran2 as t where t.trantype=1 and t.vchtype in (9,3)) and parentgrp in (" & gAcMast1.MasterName2Code(ReportFilters(4), 1, 0) & ")"
        PGRS = gdbdefault.RunSqlQueryReturn(strsql, 1)

        ' tmpint is the progress counter of the inner loop, which resets it for each party, so the
        ' bar tracks the records of the current party. partyCnt counts parties for the outer loop.
        tmpint = 1
        Dim partyCnt As Integer = 1
        ' The outer loop runs only for a positive count. ADO reports -1 when the cursor type
        ' cannot give a count, so the recordset returned here has to support counting.
        If PGRS.RecordCount > 0 Then
            ' One pass per party: one query and at most one ListView row each.
            Do While Not PGRS.EOF

                ' The abort flag is checked before each party; within a party it is checked again
                ' on every row.
                If reportAbort = True Then Exit Do
                ' The quotient is rounded when assigned to Value. Example: with 3 parties the bar
                ' shows 33, 67 and then 100, because partyCnt starts at 1 and is raised after use.
                PrgressBar.Value = partyCnt / PGRS.RecordCount * 100 : partyCnt = partyCnt + 1
                Dim PartySaleTransSQL As String

                PartySaleTransSQL = "select * from(select "
                ' The first column is later read by position through Fields.Item(0), so it is
                ' found the same way whether or not it carries the alias.
                If ReportType = "Acc_Model" Then
                    PartySaleTransSQL = PartySaleTransSQL & " month(tran2.dated)"
                Else
                    PartySaleTransSQL = PartySaleTransSQL & "   month(tran2.dated) as m "
                End If

                ' Per month, amt sums v151 and qty sums v145. The party name and code come from
                ' subqueries on the same code, so every row of the result carries one and the same
                ' partycode.
                PartySaleTransSQL = PartySaleTransSQL & ", sum(v151) as amt, sum(v145) as qty, (select name from master1 as m where m.code in (" & PGRS.Fields("code").Value & "))as party,"
                PartySaleTransSQL = PartySaleTransSQL & "(select code from master1 as m where m.code in (" & PGRS.Fields("code").Value & "))as partycode "
                ' Uses the same trantype and vchtype conditions as the party list, with v150
                ' pinned to the current party's code.
                PartySaleTransSQL = PartySaleTransSQL & "from tran2 where vchtype in (9,3) and v150=" & PGRS.Fields("code").Value & " and trantype=1"
                If ReportFilters(0) = "Y" Then
                    ' Narrows rows to the mastercode2 matching the MC name in ReportFilters(1),
                    ' looked up with the arguments 11 and 0.
                    PartySaleTransSQL = PartySaleTransSQL & "  and mastercode2 in (" & gAcMast1.MasterName2Code(ReportFilters(1), 11, 0) & ")"
                End If
                ' Rows are kept to the twelve months of the books year from FiscalStart_Date, so
                ' each month number they are grouped by stands for one month of that year. Months
                ' whose net quantity is zero are dropped, so their amount is not shown or totalled
                ' even in amount-only mode.
                PartySaleTransSQL = PartySaleTransSQL & " and tran2.dated >= ? and tran2.dated < ? group by " & "month(tran2.dated)) as v where v.qty<>0"

                Dim PartySaleTrans As New ADODB.Recordset

                ' The two ? placeholders are bound in order, the start first and then the start
                ' plus 12 months, and the upper test is strict. Example: books from 1 April cover
                ' 1 April up to, but not including, the next 1 April.
                PartySaleTrans = AccountingVoucherUDT.RunParamQuery(PartySaleTransSQL, New Object() {FiscalStart_Date, DateAdd(DateInterval.Month, 12, FiscalStart_Date)})

                ' tAmt holds the running quantity and totAmt the running amount for the current
                ' party. In VB a Dim without an initializer inside a loop body keeps its value
                ' from the previous pass, so both are zeroed in the first-row block instead of
                ' here.
                Dim tAmt As Double : Dim totAmt As Double
                Dim MonthTo_Check As String = ""
                ' This sentinel marks that no row of the current party has been handled yet; the
                ' value fits in a Long. Because this Dim has an initializer, the sentinel is set
                ' afresh for every party.
                Dim tmp_party As Long = 999999999999999999
                Dim recs As Object = ""
                tmpint = 1
                ' A party whose query returns no rows gets no ListView line and adds nothing to
                ' the footers.
                If PartySaleTrans.RecordCount <> 0 Then

                    Do While Not PartySaleTrans.EOF
                        ' On abort the inner recordset is closed here, because the ExitFor block
                        ' closes only PGRS.
                        If reportAbort = True Then PartySaleTrans.Close() : GoTo ExitFor
                        ' Progress is measured against this party's month rows. Example: with 4
                        ' rows the bar shows 25, 50, 75 and 100.
                        PrgressBar.Value = tmpint / PartySaleTrans.RecordCount * 100 : tmpint = tmpint + 1
                        ' Every row here has the same partycode, so this holds only on the first
                        ' row. Feeder and both running totals are therefore cleared once per
                        ' party, and no month cell or total from the previous party carries over.
                        If tmp_party = 999999999999999999 Or tmp_party <> PartySaleTrans.Fields("partycode").Value Then
                            If tmp_party <> 999999999999999999 Then
                                MastList.Items.Add(subitem)
                            End If
                            Feeder(0) = ""
                            Feeder(1) = ""
                            Feeder(2) = ""
                            Feeder(3) = ""
                            Feeder(4) = ""
                            Feeder(5) = ""
                            Feeder(6) = ""
                            Feeder(7) = ""
                            Feeder(8) = ""
                            Feeder(9) = ""
                            Feeder(10) = ""
                            Feeder(11) = ""
                            Feeder(12) = ""
                            Feeder(13) = ""
                            Feeder(14) = ""
                            Feeder(15) = ""
                            Feeder(16) = ""
                            Feeder(17) = ""
                            Feeder(18) = ""
                            Feeder(19) = ""
                            Feeder(20) = ""
                            Feeder(21) = ""
                            Feeder(22) = ""
                            Feeder(23) = ""
                            Feeder(24) = ""
                            Feeder(25) = ""
                            Feeder(26) = ""
                            Feeder(27) = ""
                            Feeder(28) = ""
                            Feeder(29) = ""
                            Feeder(30) = ""
                            tAmt = 0
                            totAmt = 0
                        End If

                        ' The party name is written once, on the first row; later rows keep
                        ' Feeder(0) as it is.
                        If tmp_party <> PartySaleTrans.Fields("partycode").Value Then
                            Feeder(0) = PartySaleTrans.Fields("party").Value
                        End If

                        ' The month number in the first field is matched against the books-year
                        ' positions. Example: with the year starting in April, a row for month 6
                        ' matches TitleMonth_Num(2); in "Y" mode it fills Feeder(5) and Feeder(6),
                        ' and in "N" mode it fills Feeder(3).
                        If PartySaleTrans.Fields.Item(0).Value = TitleMonth_Num(0) Then

                            If ReportFilters(3) = "Y" Then
                                ' Quantity is shown with its sign flipped, while amount is shown
                                ' as it is. Example: a sum(v145) of -5 and a sum(v151) of 1200
                                ' show as 5.00 and 1200.00, and the footer slot with the same
                                ' index gets the same values added.
                                Feeder(1) = FormatAmount(PartySaleTrans.Fields("qty").Value * -1, 2)
                                ' Footer cells are kept as formatted strings and parsed back with
                                ' CDbl before each addition. A blank cell is set to "0" first,
                                ' because CDbl of an empty string throws.
                                If Len(Trim(Throw_Total_Footer(1))) = 0 Then Throw_Total_Footer(1) = "0"
                                Throw_Total_Footer(1) = FormatAmount(CDbl(Throw_Total_Footer(1)) + CDbl(PartySaleTrans.Fields("qty").Value * -1), 2)

                                Feeder(2) = FormatAmount(PartySaleTrans.Fields("amt").Value, 2)
                                If Len(Trim(Throw_Total_Footer(2))) = 0 Then Throw_Total_Footer(2) = "0"
                                Throw_Total_Footer(2) = FormatAmount(CDbl(Throw_Total_Footer(2)) + CDbl(PartySaleTrans.Fields("amt").Value), 2)

                                ' tAmt collects the raw quantity; its sign is flipped only when
                                ' the total cell is written.
                                tAmt = tAmt + PartySaleTrans.Fields("qty").Value
                                totAmt = totAmt + PartySaleTrans.Fields("amt").Value
                            Else
                                ' In amount-only mode month k goes to column k+1, here column 1,
                                ' and to the footer slot with that same index.
                                Feeder(1) = FormatAmount(PartySaleTrans.Fields("amt").Value, 2)
                                If Len(Trim(Throw_Total_Footer(1))) = 0 Then Throw_Total_Footer(1) = "0"
                                Throw_Total_Footer(1) = FormatAmount(CDbl(Throw_Total_Footer(1)) + CDbl(PartySaleTrans.Fields("amt").Value), 2)

                                totAmt = totAmt + PartySaleTrans.Fields("amt").Value
                            End If
                        ElseIf PartySaleTrans.Fields.Item(0).Value = TitleMonth_Num(1) Then

                            If ReportFilters(3) = "Y" Then
                                Feeder(3) = FormatAmount(PartySaleTrans.Fields("qty").Value * -1, 2)
                                If Len(Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = "0"
                                Throw_Total_Footer(3) = FormatAmount(CDbl(Throw_Total_Footer(3)) + CDbl(PartySaleTrans.Fields("qty").Value * -1), 2)

                                Feeder(4) = FormatAmount(PartySaleTrans.Fields("amt").Value, 2)
                                If Len(Trim(Throw_Total_Footer(4))) = 0 Then Throw_Total_Footer(4) = "0"
                                Throw_Total_Footer(4) = FormatAmount(CDbl(Throw_Total_Footer(4)) + CDbl(PartySaleTrans.Fields("amt").Value), 2)

                                tAmt = tAmt + PartySaleTrans.Fields("qty").Value
                                totAmt = totAmt + PartySaleTrans.Fields("amt").Value
                            Else
                                ' Amount-only mode packs months into consecutive columns, so the
                                ' second month lands in index 2, the slot that "Y" mode uses for
                                ' the first month's amount. Footer indexes therefore mean
                                ' different columns in the two modes.
                                Feeder(2) = FormatAmount(PartySaleTrans.Fields("amt").Value, 2)
                                If Len(Trim(Throw_Total_Footer(2))) = 0 Then Throw_Total_Footer(2) = "0"
                                Throw_Total_Footer(2) = FormatAmount(CDbl(Throw_Total_Footer(2)) + CDbl(PartySaleTrans.Fields("amt").Value), 2)

                                totAmt = totAmt + PartySaleTrans.Fields("amt").Value
                            End If
                        ElseIf PartySaleTrans.Fields.Item(0).Value = TitleMonth_Num(2) Then

                            If ReportFilters(3) = "Y" Then
                                Feeder(5) = FormatAmount(PartySaleTrans.Fields("qty").Value * -1, 2)
                                If Len(Trim(Throw_Total_Footer(5))) = 0 Then Throw_Total_Footer(5) = "0"
                                Throw_Total_Footer(5) = FormatAmount(CDbl(Throw_Total_Footer(5)) + CDbl(PartySaleTrans.Fields("qty").Value * -1), 2)

                                Feeder(6) = FormatAmount(PartySaleTrans.Fields("amt").Value, 2)
                                If Len(Trim(Throw_Total_Footer(6))) = 0 Then Throw_Total_Footer(6) = "0"
                                Throw_Total_Footer(6) = FormatAmount(CDbl(Throw_Total_Footer(6)) + CDbl(PartySaleTrans.Fields("amt").Value), 2)

                                tAmt = tAmt + PartySaleTrans.Fields("qty").Value
                                totAmt = totAmt + PartySaleTrans.Fields("amt").Value
                            Else
                                Feeder(3) = FormatAmount(PartySaleTrans.Fields("amt").Value, 2)
                                If Len(Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = "0"
                                Throw_Total_Footer(3) = FormatAmount(CDbl(Throw_Total_Footer(3)) + CDbl(PartySaleTrans.Fields("amt").Value), 2)

                                totAmt = totAmt + PartySaleTrans.Fields("amt").Value
                            End If
                        ElseIf PartySaleTrans.Fields.Item(0).Value = TitleMonth_Num(3) Then

                            If ReportFilters(3) = "Y" Then
                                Feeder(7) = FormatAmount(PartySaleTrans.Fields("qty").Value * -1, 2)
                                If Len(Trim(Throw_Total_Footer(7))) = 0 Then Throw_Total_Footer(7) = "0"
                                Throw_Total_Footer(7) = FormatAmount(CDbl(Throw_Total_Footer(7)) + CDbl(PartySaleTrans.Fields("qty").Value * -1), 2)

                                Feeder(8) = FormatAmount(PartySaleTrans.Fields("amt").Value, 2)
                                If Len(Trim(Throw_Total_Footer(8))) = 0 Then Throw_Total_Footer(8) = "0"
                                Throw_Total_Footer(8) = FormatAmount(CDbl(Throw_Total_Footer(8)) + CDbl(PartySaleTrans.Fields("amt").Value), 2)

                                tAmt = tAmt + PartySaleTrans.Fields("qty").Value
                                totAmt = totAmt + PartySaleTrans.Fields("amt").Value
                            Else
                                Feeder(4) = FormatAmount(PartySaleTrans.Fields("amt").Value, 2)
                                If Len(Trim(Throw_Total_Footer(4))) = 0 Then Throw_Total_Footer(4) = "0"
                                Throw_Total_Footer(4) = FormatAmount(CDbl(Throw_Total_Footer(4)) + CDbl(PartySaleTrans.Fields("amt").Value), 2)

                                totAmt = totAmt + PartySaleTrans.Fields("amt").Value
                            End If
                        ElseIf PartySaleTrans.Fields.Item(0).Value = TitleMonth_Num(4) Then

                            If ReportFilters(3) = "Y" Then
                                Feeder(9) = FormatAmount(PartySaleTrans.Fields("qty").Value * -1, 2)
                                If Len(Trim(Throw_Total_Footer(9))) = 0 Then Throw_Total_Footer(9) = "0"
                                Throw_Total_Footer(9) = FormatAmount(CDbl(Throw_Total_Footer(9)) + CDbl(PartySaleTrans.Fields("qty").Value * -1), 2)

                                Feeder(10) = FormatAmount(PartySaleTrans.Fields("amt").Value, 2)
                                If Len(Trim(Throw_Total_Footer(10))) = 0 Then Throw_Total_Footer(10) = "0"
                                Throw_Total_Footer(10) = FormatAmount(CDbl(Throw_Total_Footer(10)) + CDbl(PartySaleTrans.Fields("amt").Value), 2)

                                tAmt = tAmt + PartySaleTrans.Fields("qty").Value
                                totAmt = totAmt + PartySaleTrans.Fields("amt").Value
                            Else
                                ' Fifth month in amount-only mode: index 5, which "Y" mode uses
                                ' for the third month's quantity.
                                Feeder(5) = FormatAmount(PartySaleTrans.Fields("amt").Value, 2)
                                If Len(Trim(Throw_Total_Footer(5))) = 0 Then Throw_Total_Footer(5) = "0"
                                Throw_Total_Footer(5) = FormatAmount(CDbl(Throw_Total_Footer(5)) + CDbl(PartySaleTrans.Fields("amt").Value), 2)

                                totAmt = totAmt + PartySaleTrans.Fields("amt").Value
                            End If
                        ElseIf PartySaleTrans.Fields.Item(0).Value = TitleMonth_Num(5) Then

                            If ReportFilters(3) = "Y" Then
                                Feeder(11) = FormatAmount(PartySaleTrans.Fields("qty").Value * -1, 2)
                                If Len(Trim(Throw_Total_Footer(11))) = 0 Then Throw_Total_Footer(11) = "0"
                                Throw_Total_Footer(11) = FormatAmount(CDbl(Throw_Total_Footer(11)) + CDbl(PartySaleTrans.Fields("qty").Value * -1), 2)

                                Feeder(12) = FormatAmount(PartySaleTrans.Fields("amt").Value, 2)
                                If Len(Trim(Throw_Total_Footer(12))) = 0 Then Throw_Total_Footer(12) = "0"
                                Throw_Total_Footer(12) = FormatAmount(CDbl(Throw_Total_Footer(12)) + CDbl(PartySaleTrans.Fields("amt").Value), 2)

                                tAmt = tAmt + PartySaleTrans.Fields("qty").Value
                                totAmt = totAmt + PartySaleTrans.Fields("amt").Value
                            Else
                                Feeder(6) = FormatAmount(PartySaleTrans.Fields("amt").Value, 2)
                                If Len(Trim(Throw_Total_Footer(6))) = 0 Then Throw_Total_Footer(6) = "0"
                                Throw_Total_Footer(6) = FormatAmount(CDbl(Throw_Total_Footer(6)) + CDbl(PartySaleTrans.Fields("amt").Value), 2)

                                totAmt = totAmt + PartySaleTrans.Fields("amt").Value
                            End If
                        ElseIf PartySaleTrans.Fields.Item(0).Value = TitleMonth_Num(6) Then

                            If ReportFilters(3) = "Y" Then
                                Feeder(13) = FormatAmount(PartySaleTrans.Fields("qty").Value * -1, 2)
                                If Len(Trim(Throw_Total_Footer(13))) = 0 Then Throw_Total_Footer(13) = "0"
                                Throw_Total_Footer(13) = FormatAmount(CDbl(Throw_Total_Footer(13)) + CDbl(PartySaleTrans.Fields("qty").Value * -1), 2)

                                Feeder(14) = FormatAmount(PartySaleTrans.Fields("amt").Value, 2)
                                If Len(Trim(Throw_Total_Footer(14))) = 0 Then Throw_Total_Footer(14) = "0"
                                Throw_Total_Footer(14) = FormatAmount(CDbl(Throw_Total_Footer(14)) + CDbl(PartySaleTrans.Fields("amt").Value), 2)

                                tAmt = tAmt + PartySaleTrans.Fields("qty").Value
                                totAmt = totAmt + PartySaleTrans.Fields("amt").Value
                            Else
                                Feeder(7) = FormatAmount(PartySaleTrans.Fields("amt").Value, 2)
                                If Len(Trim(Throw_Total_Footer(7))) = 0 Then Throw_Total_Footer(7) = "0"
                                Throw_Total_Footer(7) = FormatAmount(CDbl(Throw_Total_Footer(7)) + CDbl(PartySaleTrans.Fields("amt").Value), 2)

                                totAmt = totAmt + PartySaleTrans.Fields("amt").Value
                            End If
                        ElseIf PartySaleTrans.Fields.Item(0).Value = TitleMonth_Num(7) Then

                            If ReportFilters(3) = "Y" Then
                                Feeder(15) = FormatAmount(PartySaleTrans.Fields("qty").Value * -1, 2)
                                If Len(Trim(Throw_Total_Footer(15))) = 0 Then Throw_Total_Footer(15) = "0"
                                Throw_Total_Footer(15) = FormatAmount(CDbl(Throw_Total_Footer(15)) + CDbl(PartySaleTrans.Fields("qty").Value * -1), 2)

                                Feeder(16) = FormatAmount(PartySaleTrans.Fields("amt").Value, 2)
                                If Len(Trim(Throw_Total_Footer(16))) = 0 Then Throw_Total_Footer(16) = "0"
                                Throw_Total_Footer(16) = FormatAmount(CDbl(Throw_Total_Footer(16)) + CDbl(PartySaleTrans.Fields("amt").Value), 2)

                                tAmt = tAmt + PartySaleTrans.Fields("qty").Value
                                totAmt = totAmt + PartySaleTrans.Fields("amt").Value
                            Else
                                ' Eighth month in amount-only mode, column 8; each "N" branch adds
                                ' only to totAmt, never to tAmt.
                                Feeder(8) = FormatAmount(PartySaleTrans.Fields("amt").Value, 2)
                                If Len(Trim(Throw_Total_Footer(8))) = 0 Then Throw_Total_Footer(8) = "0"
                                Throw_Total_Footer(8) = FormatAmount(CDbl(Throw_Total_Footer(8)) + CDbl(PartySaleTrans.Fields("amt").Value), 2)

                                totAmt = totAmt + PartySaleTrans.Fields("amt").Value
                            End If
                        ElseIf PartySaleTrans.Fields.Item(0).Value = TitleMonth_Num(8) Then

                            If ReportFilters(3) = "Y" Then
                                Feeder(17) = FormatAmount(PartySaleTrans.Fields("qty").Value * -1, 2)
                                If Len(Trim(Throw_Total_Footer(17))) = 0 Then Throw_Total_Footer(17) = "0"
                                Throw_Total_Footer(17) = FormatAmount(CDbl(Throw_Total_Footer(17)) + CDbl(PartySaleTrans.Fields("qty").Value * -1), 2)

                                Feeder(18) = FormatAmount(PartySaleTrans.Fields("amt").Value, 2)
                                If Len(Trim(Throw_Total_Footer(18))) = 0 Then Throw_Total_Footer(18) = "0"
                                Throw_Total_Footer(18) = FormatAmount(CDbl(Throw_Total_Footer(18)) + CDbl(PartySaleTrans.Fields("amt").Value), 2)

                                tAmt = tAmt + PartySaleTrans.Fields("qty").Value
                                totAmt = totAmt + PartySaleTrans.Fields("amt").Value
                            Else
                                Feeder(9) = FormatAmount(PartySaleTrans.Fields("amt").Value, 2)
                                If Len(Trim(Throw_Total_Footer(9))) = 0 Then Throw_Total_Footer(9) = "0"
                                Throw_Total_Footer(9) = FormatAmount(CDbl(Throw_Total_Footer(9)) + CDbl(PartySaleTrans.Fields("amt").Value), 2)

                                totAmt = totAmt + PartySaleTrans.Fields("amt").Value
                            End If
                        ElseIf PartySaleTrans.Fields.Item(0).Value = TitleMonth_Num(9) Then

                            If ReportFilters(3) = "Y" Then

                                Feeder(19) = FormatAmount(PartySaleTrans.Fields("qty").Value * -1, 2)
                                If Len(Trim(Throw_Total_Footer(19))) = 0 Then Throw_Total_Footer(19) = "0"
                                Throw_Total_Footer(19) = FormatAmount(CDbl(Throw_Total_Footer(19)) + CDbl(PartySaleTrans.Fields("qty").Value * -1), 2)

                                Feeder(20) = FormatAmount(PartySaleTrans.Fields("amt").Value, 2)
                                If Len(Trim(Throw_Total_Footer(20))) = 0 Then Throw_Total_Footer(20) = "0"
                                Throw_Total_Footer(20) = FormatAmount(CDbl(Throw_Total_Footer(20)) + CDbl(PartySaleTrans.Fields("amt").Value), 2)

                                tAmt = tAmt + PartySaleTrans.Fields("qty").Value
                                totAmt = totAmt + PartySaleTrans.Fields("amt").Value
                            Else
                                Feeder(10) = FormatAmount(PartySaleTrans.Fields("amt").Value, 2)
                                If Len(Trim(Throw_Total_Footer(10))) = 0 Then Throw_Total_Footer(10) = "0"
                                Throw_Total_Footer(10) = FormatAmount(CDbl(Throw_Total_Footer(10)) + CDbl(PartySaleTrans.Fields("amt").Value), 2)

                                totAmt = totAmt + PartySaleTrans.Fields("amt").Value
                            End If
                        ElseIf PartySaleTrans.Fields.Item(0).Value = TitleMonth_Num(10) Then

                            If ReportFilters(3) = "Y" Then
                                Feeder(21) = FormatAmount(PartySaleTrans.Fields("qty").Value * -1, 2)
                                If Len(Trim(Throw_Total_Footer(21))) = 0 Then Throw_Total_Footer(21) = "0"
                                Throw_Total_Footer(21) = FormatAmount(CDbl(Throw_Total_Footer(21)) + CDbl(PartySaleTrans.Fields("qty").Value * -1), 2)

                                Feeder(22) = FormatAmount(PartySaleTrans.Fields("amt").Value, 2)
                                If Len(Trim(Throw_Total_Footer(22))) = 0 Then Throw_Total_Footer(22) = "0"
                                Throw_Total_Footer(22) = FormatAmount(CDbl(Throw_Total_Footer(22)) + CDbl(PartySaleTrans.Fields("amt").Value), 2)

                                tAmt = tAmt + PartySaleTrans.Fields("qty").Value
                                totAmt = totAmt + PartySaleTrans.Fields("amt").Value
                            Else
                                Feeder(11) = FormatAmount(PartySaleTrans.Fields("amt").Value, 2)
                                If Len(Trim(Throw_Total_Footer(11))) = 0 Then Throw_Total_Footer(11) = "0"
                                Throw_Total_Footer(11) = FormatAmount(CDbl(Throw_Total_Footer(11)) + CDbl(PartySaleTrans.Fields("amt").Value), 2)

                                totAmt = totAmt + PartySaleTrans.Fields("amt").Value
                            End If
                        ElseIf PartySaleTrans.Fields.Item(0).Value = TitleMonth_Num(11) Then

                            ' Twelfth month of the books year: the last "Y" pair ends at column
                            ' 24, just before the two total columns.
                            If ReportFilters(3) = "Y" Then
                                Feeder(23) = FormatAmount(PartySaleTrans.Fields("qty").Value * -1, 2)
                                If Len(Trim(Throw_Total_Footer(23))) = 0 Then Throw_Total_Footer(23) = "0"
                                Throw_Total_Footer(23) = FormatAmount(CDbl(Throw_Total_Footer(23)) + CDbl(PartySaleTrans.Fields("qty").Value * -1), 2)

                                Feeder(24) = FormatAmount(PartySaleTrans.Fields("amt").Value, 2)
                                If Len(Trim(Throw_Total_Footer(24))) = 0 Then Throw_Total_Footer(24) = "0"
                                Throw_Total_Footer(24) = FormatAmount(CDbl(Throw_Total_Footer(24)) + CDbl(PartySaleTrans.Fields("amt").Value), 2)

                                tAmt = tAmt + PartySaleTrans.Fields("qty").Value
                                totAmt = totAmt + PartySaleTrans.Fields("amt").Value
                            Else
                                ' The last month column in amount-only mode is 12, just before the
                                ' total column at 13.
                                Feeder(12) = FormatAmount(PartySaleTrans.Fields("amt").Value, 2)
                                If Len(Trim(Throw_Total_Footer(12))) = 0 Then Throw_Total_Footer(12) = "0"
                                Throw_Total_Footer(12) = FormatAmount(CDbl(Throw_Total_Footer(12)) + CDbl(PartySaleTrans.Fields("amt").Value), 2)

                                totAmt = totAmt + PartySaleTrans.Fields("amt").Value
                            End If
                        End If

                        ' The total cells are rewritten on every row with the running sums.
                        ' Example: June with qty -5 and amt 1200, then July with qty -3 and amt
                        ' 800, gives Feeder(25) 5.00 and Feeder(26) 1200.00 after the first row,
                        ' then 8.00 and 2000.00 after the second.
                        If ReportFilters(3) = "Y" Then
                            Feeder(25) = FormatAmount(tAmt * -1, 2)
                            If Len(Trim(Throw_Total_Footer(25))) = 0 Then Throw_Total_Footer(25) = "0"
                            ' The footer gets only this row's quantity, not the running tAmt, so
                            ' each month row is counted once. The grand total is the sum over all
                            ' rows of all parties.
                            Throw_Total_Footer(25) = FormatAmount(CDbl(Throw_Total_Footer(25)) + CDbl(PartySaleTrans.Fields("qty").Value * -1), 2)

                            Feeder(26) = FormatAmount(totAmt, 2)
                            If Len(Trim(Throw_Total_Footer(26))) = 0 Then Throw_Total_Footer(26) = "0"
                            Throw_Total_Footer(26) = FormatAmount(CDbl(Throw_Total_Footer(26)) + CDbl(PartySaleTrans.Fields("amt").Value), 2)
                        Else
                            ' The amount-only total cell sits at 13, right after the twelfth month
                            ' column at 12.
                            Feeder(13) = FormatAmount(totAmt, 2)
                            If Len(Trim(Throw_Total_Footer(13))) = 0 Then Throw_Total_Footer(13) = "0"
                            Throw_Total_Footer(13) = FormatAmount(CDbl(Throw_Total_Footer(13)) + CDbl(PartySaleTrans.Fields("amt").Value), 2)
                        End If
                        ' A new item is built from the current Feeder texts on each row. The item
                        ' built after the last row therefore holds every month's cells and the
                        ' final totals for the party.
                        subitem = New ListViewItem(Feeder)
                        ' The Tag packs twelve values joined by semicolons, with one trailing
                        ' semicolon. The party is stored by the name that MasterCode2Name returns
                        ' for its code, and the MC name from ReportFilters(1) sits in eighth
                        ' place.
                        subitem.Tag = "partySaleTrans" & ";" & gAcMast1.MasterCode2Name(PartySaleTrans.Fields("partycode").Value) & ";" & "ALL" & ";" & "" & ";" & "" & ";" & "ONE" & ";" & "" & ";" & ReportFilters(1) & ";" & "Name" & ";" & "Main" & ";" & "Y" & ";" & "Y" & ";"

                        ' Recording the code here is what makes the first-row block skip the rest
                        ' of this party's rows.
                        tmp_party = PartySaleTrans.Fields("partycode").Value
                        If tmp_party = 999999999999999999 Or tmp_party <> PartySaleTrans.Fields("partycode").Value Then
                            MastList.Items.Add(subitem)
                        End If
                        PartySaleTrans.MoveNext()
                    Loop
                    ' Adds the party's single row, the item built from its last record.
                    MastList.Items.Add(subitem)
                End If
                ' The inner recordset is closed for each party before the outer recordset
                ' advances.
                PartySaleTrans.Close()
                PGRS.MoveNext()
            Loop
        End If

' Reached from the early exit, from an abort inside the row loop, and at the normal end of the
' outer loop.
ExitFor:
        ' Both flags are left True at the end of each path through this label.
        tmpentercnt = True : reportAbort = True
        ' On the early-exit path PGRS is Nothing; on the other paths it is still open here and
        ' gets closed.
        If PGRS IsNot Nothing AndAlso PGRS.State = ADODB.ObjectStateEnum.adStateOpen Then PGRS.Close()
        PrgressBar.Visible = False
        ' Hiding the bar and pumping pending messages lets the form repaint before the method
        ' returns.
        System.Windows.Forms.Application.DoEvents()
    End Sub
End Class
