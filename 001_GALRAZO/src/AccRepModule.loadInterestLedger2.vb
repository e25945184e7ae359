' Builds an interest ledger for one account inside a ListView. For each distinct transaction date
' in the chosen range, it takes the account's balance on that date and counts the days until the
' next transaction date. Balance times days times rate becomes a credit or debit interest row.
' Slots of ReportFilters choose the account, dates, rate, rate basis, divisor, which side to list,
' rounding mode and whether zero rows appear. Each row's amount is added to the footer totals in
' Throw_Total_Footer and to a signed running figure that ends up in Lbl_Footer3. The shared
' ReportOptions flags and the ByRef ReportReload are set on both exits, so a caller must clear
' reportAbort before each run or the row loop stops at its first date.
Imports ADODB

Partial Public Class AccRepModule

    ''' <summary>
    ''' ReportFilters is read by index. Slot 0 is the account name, 1 and 2 are the From and To
    ''' dates, and 3 is the rate. Slot 4 is compared with "Annually", and 5 is the divisor of the
    ''' rate. Slot 6 is "All", "Credit" or "Debit". Slot 7 is subtracted from the shown day count, 9
    ''' is the rounding mode, and 10 is "Y" or not. Label11 is used only as the second argument to
    ''' ah.
    ''' </summary>
    Public Sub loadInterestLedger2(ByRef LableHading As Label, ByRef Label11 As Label, ByVal PrgressBar As ProgressBar, ByRef MastList As System.Windows.Forms.ListView,
                                       ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label,
                                       ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String,
                                       ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)


        ' Holds one row per distinct transaction date of the account in the range, in date order;
        ' each of its rows produces at most one ledger line.
        Dim rsDated As Recordset
        Dim Listitem As System.Windows.Forms.ListViewItem
        ' Reused for every row, so each row's cells must be cleared before they are filled.
        Dim Listarray() As String
        Dim ssql As String


        ' A second call while the refresh box is ticked and a load has already run only resets the
        ' shared flags and hides the progress bar, without touching the list or footers.
        If (RefreshReport.Checked = True And ReportReload = True) Then

            ReportOptions.tmpentercnt = True
            ReportOptions.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            Exit Sub
        Else
            ' Marks that a load has started, so the next call made while RefreshReport is ticked
            ' takes the early exit above.
            ReportReload = True
        End If


        LableHading.Text = "Interest Ledger"

        ' Items and columns are both removed, so rows and headers of whatever report was shown
        ' before cannot remain beside the new columns.
        MastList.Items.Clear()

        MastList.Columns.Clear()

        MastList.Refresh()

        ' aa gets the same header labels and footer array here and again after the columns are
        ' built; both calls come before any row or total is written.
        aa(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        ' Both layouts fill the same width: five columns of 222 make 1110, and 277 + 277 + 277 +
        ' 279 also make 1110. Any other value in slot 6 adds no columns, and no rows either, since
        ' the row branches below test the same three values.
        If ReportFilters(6) = "All" Then
            MastList.Columns.Add("Date", 222, HorizontalAlignment.Left)
            MastList.Columns.Add("Balance", 222, HorizontalAlignment.Right)
            MastList.Columns.Add("Days", 222, HorizontalAlignment.Right)
            MastList.Columns.Add("Interest Credit", 222, HorizontalAlignment.Right)
            MastList.Columns.Add("Interest debit", 222, HorizontalAlignment.Right)
        ElseIf ReportFilters(6) = "Credit" Then
            MastList.Columns.Add("Date", 277, HorizontalAlignment.Left)
            MastList.Columns.Add("Balance", 277, HorizontalAlignment.Right)
            MastList.Columns.Add("Days", 277, HorizontalAlignment.Right)
            MastList.Columns.Add("Interest Credit", 279, HorizontalAlignment.Right)
        ElseIf ReportFilters(6) = "Debit" Then
            MastList.Columns.Add("Date", 277, HorizontalAlignment.Left)
            MastList.Columns.Add("Balance", 277, HorizontalAlignment.Right)
            MastList.Columns.Add("Days", 277, HorizontalAlignment.Right)
            MastList.Columns.Add("Interest debit", 279, HorizontalAlignment.Right)
        End If

        ' Detail view is what makes the added columns and the sub-item cells visible; grid lines
        ' and full-row selection only change the look.
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True

        aa(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        ' Ten slots are allocated, but only indexes 0 to 4 are ever written or cleared below.
        ReDim Listarray(9)

        af("InterestLedger", MastList)

        Lbl_Header2.Text = "Account Name : " & ReportFilters(0)

        If ReportOptions.Comp_CompanyDateType = DateFormatTag Then

            ' The range header follows the company date setting: ap is used when it equals
            ' DateFormatTag, otherwise a fixed dd-MM-yyyy pattern.
            Lbl_Header3.Text = "From : " & ap(CDate(ReportFilters(1))) & " To : " & ap(CDate(ReportFilters(2)))

        Else

            Lbl_Header3.Text = "From : " & Format(CDate(ReportFilters(1)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(2)), "dd-MM-yyyy")

        End If

        Lbl_Header4.Text = "Interest Rate : " & ReportFilters(3) & " %"

        Dim pty_Bal As String
        Dim days As Object
        ' Signed sum of every interest amount that is listed. Credit adds positively and debit
        ' negatively, and it is rounded the same way as the row it belongs to.
        Dim InterestTillDate As Double
        Dim interestAmt As Object
        Dim rsPTYBAL As Recordset
        Dim dateedB As String
        Dim toDatedB As String

        InterestTillDate = 0

        ' Grouping by dated collapses several transactions on one day into a single row, so the
        ' ledger has one line per day that has activity. Days with no transaction in the range
        ' produce no line of their own.
        ssql = "select dated from tran2 where mastercode1=" & AppGlobals.MasterData.MasterName2Code(ReportFilters(0), 2, 0) & "  "
        ssql = ssql & " and dated >= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(1)), 0, False)
        ssql = ssql & " and  dated <= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(2)), 0, False) & " "
        ssql = ssql & " group by dated order by dated "
        ssql = ssql & ""

        rsDated = New Recordset
        ' Only the count is checked below, so an empty range skips the whole loop and leaves
        ' Lbl_Footer3 as it was; the closing flag resets still run.
        rsDated = AppGlobals.QueryExecutor.RunSqlQueryReturn(ssql, 1)

        If rsDated.RecordCount > 0 Then

            While rsDated.EOF = False

                ' The next date is looked up over this account's transactions up to the To
                ' date. It ends the span that earns interest at this date's
                ' balance.
                ssql = "select top 1 dated from tran2 where mastercode1=" & AppGlobals.MasterData.MasterName2Code(ReportFilters(0), 2, 0) & " and dated > " & AppGlobals.MasterData.getLongDate(rsDated.Fields("dated").Value)
                ssql = ssql & " and dated <= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(2)), 0, False)
                ssql = ssql & " group by dated order by dated "

                rsPTYBAL = New Recordset
                ' This recordset first holds the next date and is then replaced by the balance
                ' query, so toDatedB must be read from it before the reassignment further down.
                rsPTYBAL = AppGlobals.QueryExecutor.RunSqlQueryReturn(ssql, 1)

                If rsPTYBAL.RecordCount > 0 Then
                    ' toDatedB and dateedB are kept as text and converted back at the DateDiff
                    ' call: the dd-MM-yyyy text with that exact pattern, whatever the date
                    ' setting, the company calendar's text with CDate.
                    If ReportOptions.Comp_CompanyDateType = DateFormatTag Then
                        toDatedB = ap(CDate(rsPTYBAL.Fields("dated").Value))
                    Else
                        toDatedB = Format(rsPTYBAL.Fields("dated").Value, "dd-MM-yyyy")
                    End If
                Else
                    ' Only when no later transaction exists up to the To date does the span end one
                    ' day after it, so the To date itself is counted. A last date three days before the To
                    ' date gives 4 days.
                    toDatedB = Format(CDate(ReportFilters(2)).AddDays(1), "dd-MM-yyyy")
                End If


                ' The balance for a date is v12 from master1 plus the sum of v3 over transactions
                ' up to and including that date, so the date's own transactions are in it. When no
                ' such transaction exists, SUM over no rows gives NULL, the outer SUM skips it,
                ' and the balance is v12 alone.
                pty_Bal = " select sum(bal) as partybal from (select v12 as bal from master1 where code=" & AppGlobals.MasterData.MasterName2Code(ReportFilters(0), 2, 0) & "   "
                ' UNION ALL keeps both rows even when they are equal. With v12 = 500 and a
                ' transaction sum of 500, plain UNION would drop one row and give 500 instead of
                ' 1000.
                pty_Bal = pty_Bal & " union all select sum(v3) as bal from tran2 where mastercode1=" & AppGlobals.MasterData.MasterName2Code(ReportFilters(0), 2, 0)
                ' There is no lower date bound here, so transactions dated before the From date
                ' are still part of the balance carried into the first listed date.
                pty_Bal = pty_Bal & " and  dated <= " & AppGlobals.MasterData.getLongDate(rsDated.Fields("dated").Value) & " ) as v  "

                rsPTYBAL = New Recordset
                ' An aggregate with no GROUP BY returns exactly one row, so the inner loop below
                ' runs once per date.
                rsPTYBAL = AppGlobals.QueryExecutor.RunSqlQueryReturn(pty_Bal, 1)

                ' The counter restarts for every date. With a single balance row, the bar is set
                ' to (1 / 1) * 100 = 100 on each pass, not spread across the dates.
                ProgressCounter = 1

                While rsPTYBAL.EOF = False

                    ' Leaving here returns at once, skipping the net-interest footer and the
                    ' closing resets below, so the progress bar stays visible.
                    If ReportOptions.reportAbort Then
                        Exit Sub
                    End If
                    PrgressBar.Value = (ProgressCounter / rsPTYBAL.RecordCount) * 100

                    ProgressCounter = ProgressCounter + 1
                    ' Cleared on every pass, because a credit row followed by a debit row would
                    ' otherwise still show the earlier credit amount in column 3.
                    Listarray(0) = ""
                    Listarray(1) = ""
                    Listarray(2) = ""
                    Listarray(3) = ""
                    Listarray(4) = ""

                    ' The date is turned into text in the same format chosen for toDatedB, so the
                    ' DateDiff call below can read both back the same way.
                    If ReportOptions.Comp_CompanyDateType = DateFormatTag Then
                        dateedB = ap(CDate(rsDated.Fields("dated").Value))
                    Else
                        dateedB = Format(rsDated.Fields("dated").Value, "dd-MM-yyyy")
                    End If

                    ' DateDiff with "d" counts whole days from this date up to the end of its
                    ' span. A next transaction seven days later gives 7; as the last date, three
                    ' days before To, it gives 4.
                    If ReportOptions.Comp_CompanyDateType = DateFormatTag Then
                        days = DateDiff("d", dateedB, CDate(toDatedB))
                    Else
                        days = DateDiff("d", Date.ParseExact(dateedB, "dd-MM-yyyy", System.Globalization.CultureInfo.InvariantCulture), Date.ParseExact(toDatedB, "dd-MM-yyyy", System.Globalization.CultureInfo.InvariantCulture))
                    End If

                    ' Balance 10000, 30 days, rate 12 and divisor 365 give 10000 * 30 * (12 / 100
                    ' / 365) ≈ 98.63. On any basis other than "Annually" the rate is multiplied by
                    ' 12 first, so a rate of 1 gives the same 98.63. A negative balance gives
                    ' negative interest.
                    If ReportFilters(4) = "Annually" Then
                        interestAmt = rsPTYBAL.Fields("partybal").Value * days * (ReportFilters(3) / 100 / ReportFilters(5))
                    Else
                        interestAmt = rsPTYBAL.Fields("partybal").Value * days * ((ReportFilters(3) * 12) / 100 / ReportFilters(5))
                    End If

                    ' "All" with slot 10 = "Y" lists every date, even at zero interest. "All"
                    ' without it lists only non-zero amounts. "Credit" lists only positive amounts
                    ' and "Debit" only negative ones, and there slot 10 gives the same rows either
                    ' way.
                    If ReportFilters(6) = "All" Then
                        If ReportFilters(10) = "Y" Then

                            If ReportOptions.Comp_CompanyDateType = DateFormatTag Then
                                Listarray(0) = ap(CDate(rsDated.Fields("dated").Value))
                            Else
                                Listarray(0) = Format(rsDated.Fields("dated").Value, "dd-MM-yyyy")
                            End If
                            Listarray(1) = ah(rsPTYBAL.Fields("partybal").Value, Label11)
                            ' Slot 7 only changes the day count shown in the cell; the interest
                            ' above was already computed with the full days.
                            Listarray(2) = days - ReportFilters(7)

                            ' Negative interest goes into the debit column (index 4) and is shown
                            ' without its sign. Zero interest falls to the credit side below.
                            If interestAmt < 0 Then

                                ' The four rounding modes give the same result for the row cell,
                                ' the footer total and InterestTillDate, so the printed figures
                                ' and the net agree.
                                If ReportFilters(9) = "Not Reqd" Then

                                    Listarray(4) = NumberToWords.FormatAmount((interestAmt * -1), AppGlobals.InventorySettings.ItemPriceDecimal)

                                    ' An empty footer slot is set to 0 first, so the numeric
                                    ' addition below has a number to start from on the first row.
                                    If Len(Trim(Throw_Total_Footer(4))) = 0 Then Throw_Total_Footer(4) = 0
                                    ' The running total is stored back as text through
                                    ' FormatAmount with 2 as its second argument, while each row
                                    ' cell uses InventorySettings.ItemPriceDecimal.
                                    Throw_Total_Footer(4) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(4)) + CDbl((interestAmt * -1)), 2)

                                    ' The signed value is added, so debit interest lowers the net
                                    ' figure even though the cell shows it as positive.
                                    InterestTillDate = InterestTillDate + interestAmt

                                ElseIf ReportFilters(9) = "Automatic" Then

                                    ' Math.Round rounds half to even by default: -2.5 becomes -2
                                    ' and -3.5 becomes -4, before the sign is dropped for display.
                                    Listarray(4) = NumberToWords.FormatAmount(Math.Round(interestAmt) * -1, AppGlobals.InventorySettings.ItemPriceDecimal)
                                    If Len(Trim(Throw_Total_Footer(4))) = 0 Then Throw_Total_Footer(4) = 0

                                    ' The + with a Double operand turns the stored footer text
                                    ' back into a number before adding.
                                    Throw_Total_Footer(4) = NumberToWords.FormatAmount(Throw_Total_Footer(4) + CDbl(Math.Round(interestAmt) * -1), 2)
                                    InterestTillDate = InterestTillDate + Math.Round(interestAmt)


                                ElseIf ReportFilters(9) = "Always Lower" Then

                                    ' On a negative amount Ceiling moves toward zero: -98.63
                                    ' becomes -98 and is shown as 98. That is the smaller debit,
                                    ' which matches the "Always Lower" label.
                                    Listarray(4) = NumberToWords.FormatAmount(Math.Ceiling(interestAmt) * -1, AppGlobals.InventorySettings.ItemPriceDecimal)
                                    If Len(Trim(Throw_Total_Footer(4))) = 0 Then Throw_Total_Footer(4) = 0

                                    Throw_Total_Footer(4) = NumberToWords.FormatAmount(Throw_Total_Footer(4) + CDbl(Math.Ceiling(interestAmt) * -1), 2)
                                    InterestTillDate = InterestTillDate + Math.Ceiling(interestAmt)

                                ElseIf ReportFilters(9) = "Always Upper" Then

                                    ' Floor moves away from zero on a negative amount: -98.63
                                    ' becomes -99 and is shown as 99, the larger debit.
                                    Listarray(4) = NumberToWords.FormatAmount(Math.Floor(interestAmt) * -1, AppGlobals.InventorySettings.ItemPriceDecimal)
                                    If Len(Trim(Throw_Total_Footer(4))) = 0 Then Throw_Total_Footer(4) = 0

                                    Throw_Total_Footer(4) = NumberToWords.FormatAmount(Throw_Total_Footer(4) + CDbl(Math.Floor(interestAmt) * -1), 2)
                                    InterestTillDate = InterestTillDate + Math.Floor(interestAmt)

                                End If


                            Else

                                ' Reached for zero as well as positive interest, so with slot 10 =
                                ' "Y" a zero row shows 0 in the credit column and adds 0 to the
                                ' total.
                                If ReportFilters(9) = "Not Reqd" Then

                                    Listarray(3) = NumberToWords.FormatAmount((interestAmt), AppGlobals.InventorySettings.ItemPriceDecimal)

                                    If Len(Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0
                                    Throw_Total_Footer(3) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(3)) + CDbl((interestAmt)), 2)

                                    InterestTillDate = InterestTillDate + interestAmt

                                ElseIf ReportFilters(9) = "Automatic" Then

                                    ' Half-to-even again: 2.5 becomes 2 and 3.5 becomes 4.
                                    Listarray(3) = NumberToWords.FormatAmount(Math.Round(interestAmt), AppGlobals.InventorySettings.ItemPriceDecimal)
                                    If Len(Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0

                                    Throw_Total_Footer(3) = NumberToWords.FormatAmount(Throw_Total_Footer(3) + CDbl(Math.Round(interestAmt)), 2)
                                    InterestTillDate = InterestTillDate + Math.Round(interestAmt)


                                ElseIf ReportFilters(9) = "Always Upper" Then

                                    ' On a positive amount Ceiling raises it: 98.63 becomes 99.
                                    Listarray(3) = NumberToWords.FormatAmount(Math.Ceiling(interestAmt), AppGlobals.InventorySettings.ItemPriceDecimal)
                                    If Len(Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0

                                    Throw_Total_Footer(3) = NumberToWords.FormatAmount(Throw_Total_Footer(3) + CDbl(Math.Ceiling(interestAmt)), 2)
                                    InterestTillDate = InterestTillDate + Math.Ceiling(interestAmt)

                                ElseIf ReportFilters(9) = "Always Lower" Then

                                    ' Floor lowers a positive amount: 98.63 becomes 98.
                                    Listarray(3) = NumberToWords.FormatAmount(Math.Floor(interestAmt), AppGlobals.InventorySettings.ItemPriceDecimal)
                                    If Len(Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0

                                    Throw_Total_Footer(3) = NumberToWords.FormatAmount(Throw_Total_Footer(3) + CDbl(Math.Floor(interestAmt)), 2)
                                    InterestTillDate = InterestTillDate + Math.Floor(interestAmt)

                                End If

                            End If

                            ' The item is built from the whole array, so its cells follow the slot
                            ' order: date, balance, days, credit, debit.
                            Listitem = New ListViewItem(Listarray)

                            ' Every row gets the same Tag: the account name and the raw From and
                            ' To filter text, followed by fixed fields, all separated by
                            ' semicolons.
                            Listitem.Tag = "Rep5026;" & ReportFilters(0) & ";" & ReportFilters(1) & ";" & ReportFilters(2) & ";" & "Name" & ";" & "Single Account (Auto)" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "All Entries;" & "N;" & "N;" & "N;" & "N;" & "N;"

                            MastList.Items.Add(Listitem)

                        Else

                            ' Without slot 10 = "Y", dates whose interest is exactly zero are left
                            ' out of the list and out of every total.
                            If (interestAmt <> 0) Then

                                If ReportOptions.Comp_CompanyDateType = DateFormatTag Then
                                    Listarray(0) = ap(CDate(rsDated.Fields("dated").Value))
                                Else
                                    Listarray(0) = Format(rsDated.Fields("dated").Value, "dd-MM-yyyy")
                                End If
                                Listarray(1) = ah(rsPTYBAL.Fields("partybal").Value, Label11)
                                Listarray(2) = days - ReportFilters(7)

                                ' Same split as above: negative amounts go to the debit column,
                                ' zero and positive amounts to the credit column.
                                If interestAmt < 0 Then

                                    If ReportFilters(9) = "Not Reqd" Then

                                        Listarray(4) = NumberToWords.FormatAmount((interestAmt * -1), AppGlobals.InventorySettings.ItemPriceDecimal)

                                        If Len(Trim(Throw_Total_Footer(4))) = 0 Then Throw_Total_Footer(4) = 0
                                        Throw_Total_Footer(4) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(4)) + CDbl((interestAmt * -1)), 2)

                                        InterestTillDate = InterestTillDate + interestAmt

                                    ElseIf ReportFilters(9) = "Automatic" Then

                                        Listarray(4) = NumberToWords.FormatAmount(Math.Round(interestAmt) * -1, AppGlobals.InventorySettings.ItemPriceDecimal)
                                        If Len(Trim(Throw_Total_Footer(4))) = 0 Then Throw_Total_Footer(4) = 0

                                        Throw_Total_Footer(4) = NumberToWords.FormatAmount(Throw_Total_Footer(4) + CDbl(Math.Round(interestAmt) * -1), 2)
                                        InterestTillDate = InterestTillDate + Math.Round(interestAmt)


                                    ElseIf ReportFilters(9) = "Always Lower" Then

                                        Listarray(4) = NumberToWords.FormatAmount(Math.Ceiling(interestAmt) * -1, AppGlobals.InventorySettings.ItemPriceDecimal)
                                        If Len(Trim(Throw_Total_Footer(4))) = 0 Then Throw_Total_Footer(4) = 0

                                        Throw_Total_Footer(4) = NumberToWords.FormatAmount(Throw_Total_Footer(4) + CDbl(Math.Ceiling(interestAmt) * -1), 2)
                                        InterestTillDate = InterestTillDate + Math.Ceiling(interestAmt)

                                    ElseIf ReportFilters(9) = "Always Upper" Then

                                        Listarray(4) = NumberToWords.FormatAmount(Math.Floor(interestAmt) * -1, AppGlobals.InventorySettings.ItemPriceDecimal)
                                        If Len(Trim(Throw_Total_Footer(4))) = 0 Then Throw_Total_Footer(4) = 0

                                        Throw_Total_Footer(4) = NumberToWords.FormatAmount(Throw_Total_Footer(4) + CDbl(Math.Floor(interestAmt) * -1), 2)
                                        InterestTillDate = InterestTillDate + Math.Floor(interestAmt)

                                    End If


                                Else

                                    If ReportFilters(9) = "Not Reqd" Then

                                        Listarray(3) = NumberToWords.FormatAmount((interestAmt), AppGlobals.InventorySettings.ItemPriceDecimal)

                                        If Len(Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0
                                        Throw_Total_Footer(3) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(3)) + CDbl((interestAmt)), 2)

                                        InterestTillDate = InterestTillDate + interestAmt

                                    ElseIf ReportFilters(9) = "Automatic" Then

                                        Listarray(3) = NumberToWords.FormatAmount(Math.Round(interestAmt), AppGlobals.InventorySettings.ItemPriceDecimal)
                                        If Len(Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0

                                        Throw_Total_Footer(3) = NumberToWords.FormatAmount(Throw_Total_Footer(3) + CDbl(Math.Round(interestAmt)), 2)
                                        InterestTillDate = InterestTillDate + Math.Round(interestAmt)


                                    ElseIf ReportFilters(9) = "Always Upper" Then

                                        Listarray(3) = NumberToWords.FormatAmount(Math.Ceiling(interestAmt), AppGlobals.InventorySettings.ItemPriceDecimal)
                                        If Len(Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0

                                        Throw_Total_Footer(3) = NumberToWords.FormatAmount(Throw_Total_Footer(3) + CDbl(Math.Ceiling(interestAmt)), 2)
                                        InterestTillDate = InterestTillDate + Math.Ceiling(interestAmt)

                                    ElseIf ReportFilters(9) = "Always Lower" Then

                                        Listarray(3) = NumberToWords.FormatAmount(Math.Floor(interestAmt), AppGlobals.InventorySettings.ItemPriceDecimal)
                                        If Len(Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0

                                        Throw_Total_Footer(3) = NumberToWords.FormatAmount(Throw_Total_Footer(3) + CDbl(Math.Floor(interestAmt)), 2)
                                        InterestTillDate = InterestTillDate + Math.Floor(interestAmt)

                                    End If


                                End If

                                Listitem = New ListViewItem(Listarray)

                                Listitem.Tag = "Rep5026;" & ReportFilters(0) & ";" & ReportFilters(1) & ";" & ReportFilters(2) & ";" & "Name" & ";" & "Single Account (Auto)" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "All Entries;" & "N;" & "N;" & "N;" & "N;" & "N;"

                                MastList.Items.Add(Listitem)

                            End If

                        End If

                    ElseIf ReportFilters(6) = "Credit" Then

                        If ReportFilters(10) = "Y" Then

                            ' Only positive interest is listed in this mode. Debit interest is
                            ' neither shown nor added to InterestTillDate, so the net footer then
                            ' covers credits alone.
                            If interestAmt > 0 Then

                                If ReportOptions.Comp_CompanyDateType = DateFormatTag Then
                                    Listarray(0) = ap(CDate(rsDated.Fields("dated").Value))
                                Else
                                    Listarray(0) = Format(rsDated.Fields("dated").Value, "dd-MM-yyyy")
                                End If
                                Listarray(1) = ah(rsPTYBAL.Fields("partybal").Value, Label11)
                                Listarray(2) = days - ReportFilters(7)

                                If ReportFilters(9) = "Not Reqd" Then

                                    ' With four columns, index 3 is the "Interest Credit" column
                                    ' here, and the total goes to footer slot 3.
                                    Listarray(3) = NumberToWords.FormatAmount((interestAmt), AppGlobals.InventorySettings.ItemPriceDecimal)
                                    If Len(Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0
                                    Throw_Total_Footer(3) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(3)) + CDbl((interestAmt)), 2)

                                    InterestTillDate = InterestTillDate + interestAmt

                                ElseIf ReportFilters(9) = "Automatic" Then

                                    Listarray(3) = NumberToWords.FormatAmount(Math.Round(interestAmt), AppGlobals.InventorySettings.ItemPriceDecimal)
                                    If Len(Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0

                                    Throw_Total_Footer(3) = NumberToWords.FormatAmount(Throw_Total_Footer(3) + CDbl(Math.Round(interestAmt)), 2)
                                    InterestTillDate = InterestTillDate + Math.Round(interestAmt)


                                ElseIf ReportFilters(9) = "Always Upper" Then

                                    Listarray(3) = NumberToWords.FormatAmount(Math.Ceiling(interestAmt), AppGlobals.InventorySettings.ItemPriceDecimal)
                                    If Len(Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0

                                    Throw_Total_Footer(3) = NumberToWords.FormatAmount(Throw_Total_Footer(3) + CDbl(Math.Ceiling(interestAmt)), 2)
                                    InterestTillDate = InterestTillDate + Math.Ceiling(interestAmt)

                                ElseIf ReportFilters(9) = "Always Lower" Then

                                    Listarray(3) = NumberToWords.FormatAmount(Math.Floor(interestAmt), AppGlobals.InventorySettings.ItemPriceDecimal)
                                    If Len(Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0

                                    Throw_Total_Footer(3) = NumberToWords.FormatAmount(Throw_Total_Footer(3) + CDbl(Math.Floor(interestAmt)), 2)
                                    InterestTillDate = InterestTillDate + Math.Floor(interestAmt)

                                End If

                                Listitem = New ListViewItem(Listarray)

                                Listitem.Tag = "Rep5026;" & ReportFilters(0) & ";" & ReportFilters(1) & ";" & ReportFilters(2) & ";" & "Name" & ";" & "Single Account (Auto)" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "All Entries;" & "N;" & "N;" & "N;" & "N;" & "N;"

                                MastList.Items.Add(Listitem)

                            End If

                        Else

                            ' The non-zero test is implied by the positive test inside it, so this
                            ' path lists exactly the same rows as the "Y" path above.
                            If (interestAmt <> 0) Then

                                If interestAmt > 0 Then

                                    If ReportOptions.Comp_CompanyDateType = DateFormatTag Then
                                        Listarray(0) = ap(CDate(rsDated.Fields("dated").Value))
                                    Else
                                        Listarray(0) = Format(rsDated.Fields("dated").Value, "dd-MM-yyyy")
                                    End If
                                    Listarray(1) = ah(rsPTYBAL.Fields("partybal").Value, Label11)
                                    Listarray(2) = days - ReportFilters(7)

                                    If ReportFilters(9) = "Not Reqd" Then

                                        Listarray(3) = NumberToWords.FormatAmount((interestAmt), AppGlobals.InventorySettings.ItemPriceDecimal)
                                        If Len(Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0
                                        Throw_Total_Footer(3) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(3)) + CDbl((interestAmt)), 2)

                                        InterestTillDate = InterestTillDate + interestAmt

                                    ElseIf ReportFilters(9) = "Automatic" Then

                                        Listarray(3) = NumberToWords.FormatAmount(Math.Round(interestAmt), AppGlobals.InventorySettings.ItemPriceDecimal)
                                        If Len(Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0

                                        Throw_Total_Footer(3) = NumberToWords.FormatAmount(Throw_Total_Footer(3) + CDbl(Math.Round(interestAmt)), 2)
                                        InterestTillDate = InterestTillDate + Math.Round(interestAmt)


                                    ElseIf ReportFilters(9) = "Always Upper" Then

                                        Listarray(3) = NumberToWords.FormatAmount(Math.Ceiling(interestAmt), AppGlobals.InventorySettings.ItemPriceDecimal)
                                        If Len(Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0

                                        Throw_Total_Footer(3) = NumberToWords.FormatAmount(Throw_Total_Footer(3) + CDbl(Math.Ceiling(interestAmt)), 2)
                                        InterestTillDate = InterestTillDate + Math.Ceiling(interestAmt)

                                    ElseIf ReportFilters(9) = "Always Lower" Then

                                        Listarray(3) = NumberToWords.FormatAmount(Math.Floor(interestAmt), AppGlobals.InventorySettings.ItemPriceDecimal)
                                        If Len(Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0

                                        Throw_Total_Footer(3) = NumberToWords.FormatAmount(Throw_Total_Footer(3) + CDbl(Math.Floor(interestAmt)), 2)
                                        InterestTillDate = InterestTillDate + Math.Floor(interestAmt)

                                    End If

                                    Listitem = New ListViewItem(Listarray)

                                    Listitem.Tag = "Rep5026;" & ReportFilters(0) & ";" & ReportFilters(1) & ";" & ReportFilters(2) & ";" & "Name" & ";" & "Single Account (Auto)" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "All Entries;" & "N;" & "N;" & "N;" & "N;" & "N;"

                                    MastList.Items.Add(Listitem)

                                End If

                            End If

                        End If


                    ElseIf ReportFilters(6) = "Debit" Then

                        If ReportFilters(10) = "Y" Then

                            ' Only negative interest is listed in this mode, so positive interest
                            ' is left out of both the rows and the net footer.
                            If interestAmt < 0 Then

                                If ReportOptions.Comp_CompanyDateType = DateFormatTag Then
                                    Listarray(0) = ap(CDate(rsDated.Fields("dated").Value))
                                Else
                                    Listarray(0) = Format(rsDated.Fields("dated").Value, "dd-MM-yyyy")
                                End If
                                Listarray(1) = ah(rsPTYBAL.Fields("partybal").Value, Label11)
                                Listarray(2) = days - ReportFilters(7)

                                If ReportFilters(9) = "Not Reqd" Then

                                    ' With four columns, the debit amount goes in index 3
                                    ' ("Interest debit") and its total in footer slot 3, unlike
                                    ' the "All" layout, which uses index 4.
                                    Listarray(3) = NumberToWords.FormatAmount((interestAmt * -1), AppGlobals.InventorySettings.ItemPriceDecimal)
                                    If Len(Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0
                                    Throw_Total_Footer(3) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(3)) + CDbl((interestAmt * -1)), 2)

                                    ' The signed negative value is added, so the net footer
                                    ' reports a debit while the column and footer total show
                                    ' positive amounts.
                                    InterestTillDate = InterestTillDate + interestAmt

                                ElseIf ReportFilters(9) = "Automatic" Then

                                    Listarray(3) = NumberToWords.FormatAmount(Math.Round(interestAmt) * -1, AppGlobals.InventorySettings.ItemPriceDecimal)
                                    If Len(Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0

                                    Throw_Total_Footer(3) = NumberToWords.FormatAmount(Throw_Total_Footer(3) + CDbl(Math.Round(interestAmt) * -1), 2)
                                    InterestTillDate = InterestTillDate + Math.Round(interestAmt)


                                ElseIf ReportFilters(9) = "Always Lower" Then

                                    ' As in the "All" layout, "Always Lower" uses Ceiling on the
                                    ' negative amount, giving the smaller debit.
                                    Listarray(3) = NumberToWords.FormatAmount(Math.Ceiling(interestAmt) * -1, AppGlobals.InventorySettings.ItemPriceDecimal)
                                    If Len(Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0

                                    Throw_Total_Footer(3) = NumberToWords.FormatAmount(Throw_Total_Footer(3) + CDbl(Math.Ceiling(interestAmt) * -1), 2)
                                    InterestTillDate = InterestTillDate + Math.Ceiling(interestAmt)

                                ElseIf ReportFilters(9) = "Always Upper" Then

                                    ' "Always Upper" uses Floor on the negative amount, giving the
                                    ' larger debit.
                                    Listarray(3) = NumberToWords.FormatAmount(Math.Floor(interestAmt) * -1, AppGlobals.InventorySettings.ItemPriceDecimal)
                                    If Len(Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0

                                    Throw_Total_Footer(3) = NumberToWords.FormatAmount(Throw_Total_Footer(3) + CDbl(Math.Floor(interestAmt) * -1), 2)
                                    InterestTillDate = InterestTillDate + Math.Floor(interestAmt)

                                End If

                                Listitem = New ListViewItem(Listarray)

                                Listitem.Tag = "Rep5026;" & ReportFilters(0) & ";" & ReportFilters(1) & ";" & ReportFilters(2) & ";" & "Name" & ";" & "Single Account (Auto)" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "All Entries;" & "N;" & "N;" & "N;" & "N;" & "N;"

                                MastList.Items.Add(Listitem)

                            End If

                        Else

                            ' As in the Credit mode, the non-zero check is covered by the sign
                            ' test inside it, so both paths list the same rows.
                            If (interestAmt <> 0) Then

                                If interestAmt < 0 Then

                                    If ReportOptions.Comp_CompanyDateType = DateFormatTag Then
                                        Listarray(0) = ap(CDate(rsDated.Fields("dated").Value))
                                    Else
                                        Listarray(0) = Format(rsDated.Fields("dated").Value, "dd-MM-yyyy")
                                    End If
                                    Listarray(1) = ah(rsPTYBAL.Fields("partybal").Value, Label11)
                                    Listarray(2) = days - ReportFilters(7)

                                    If ReportFilters(9) = "Not Reqd" Then

                                        Listarray(3) = NumberToWords.FormatAmount((interestAmt * -1), AppGlobals.InventorySettings.ItemPriceDecimal)
                                        If Len(Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0
                                        Throw_Total_Footer(3) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(3)) + CDbl((interestAmt * -1)), 2)

                                        InterestTillDate = InterestTillDate + interestAmt

                                    ElseIf ReportFilters(9) = "Automatic" Then

                                        Listarray(3) = NumberToWords.FormatAmount(Math.Round(interestAmt) * -1, AppGlobals.InventorySettings.ItemPriceDecimal)
                                        If Len(Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0

                                        Throw_Total_Footer(3) = NumberToWords.FormatAmount(Throw_Total_Footer(3) + CDbl(Math.Round(interestAmt) * -1), 2)
                                        InterestTillDate = InterestTillDate + Math.Round(interestAmt)


                                    ElseIf ReportFilters(9) = "Always Lower" Then

                                        Listarray(3) = NumberToWords.FormatAmount(Math.Ceiling(interestAmt) * -1, AppGlobals.InventorySettings.ItemPriceDecimal)
                                        If Len(Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0

                                        Throw_Total_Footer(3) = NumberToWords.FormatAmount(Throw_Total_Footer(3) + CDbl(Math.Ceiling(interestAmt) * -1), 2)
                                        InterestTillDate = InterestTillDate + Math.Ceiling(interestAmt)

                                    ElseIf ReportFilters(9) = "Always Upper" Then

                                        Listarray(3) = NumberToWords.FormatAmount(Math.Floor(interestAmt) * -1, AppGlobals.InventorySettings.ItemPriceDecimal)
                                        If Len(Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0

                                        Throw_Total_Footer(3) = NumberToWords.FormatAmount(Throw_Total_Footer(3) + CDbl(Math.Floor(interestAmt) * -1), 2)
                                        InterestTillDate = InterestTillDate + Math.Floor(interestAmt)

                                    End If

                                    Listitem = New ListViewItem(Listarray)

                                    Listitem.Tag = "Rep5026;" & ReportFilters(0) & ";" & ReportFilters(1) & ";" & ReportFilters(2) & ";" & "Name" & ";" & "Single Account (Auto)" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "All Entries;" & "N;" & "N;" & "N;" & "N;" & "N;"

                                    MastList.Items.Add(Listitem)

                                End If

                            End If


                        End If

                    End If

                    ' Moving past the single balance row ends the inner loop; the next date is
                    ' handled only after the outer MoveNext below.
                    rsPTYBAL.MoveNext()

                End While

                ' Moves to the next distinct date, whose next-date and balance queries are run
                ' afresh on the next pass.
                rsDated.MoveNext()

            End While

            ' The net is shown without its sign, with the side named in text instead: -120.5
            ' prints as 120.5 marked debit, and zero counts as Credit.
            If InterestTillDate < 0 Then
                Lbl_Footer3.Text = "Nett. Interest : " & NumberToWords.FormatAmount((InterestTillDate * -1), 2) & " (debit)"
            Else
                Lbl_Footer3.Text = "Nett. Interest : " & NumberToWords.FormatAmount(InterestTillDate, 2) & " (Credit)"
            End If

        End If

        ' The same flag values and progress-bar state as the early exit, so the caller sees one
        ' end state however the load finished, apart from the abort return inside the loop.
        ReportOptions.tmpentercnt = True
        ReportOptions.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()


    End Sub

End Class
