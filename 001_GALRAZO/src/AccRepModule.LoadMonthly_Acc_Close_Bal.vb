' Builds a monthly ledger report for one account in a ListView, with one row per month showing its
' debits, its credits and a running balance. If the refresh box is ticked and the report is
' already loaded, it only resets the report flags and hides the progress bar. Otherwise it turns
' the start and end month filters into SQL date conditions by matching them against the twelve
' months that follow the books-from date. It then reads the account's v12 value and the postings
' made before the start month, which together seed the opening balance, and runs one grouped query
' for the months in range. Each result row adds to the running balance and to the debit and credit
' totals in Throw_Total_Footer.
Imports ADODB

Partial Public Class AccRepModule


    ''' <summary>
    ''' ReportFilters(0) holds the account name or alias, and (1) and (2) hold the start and end
    ''' month names. ReportReload is set to True on a rebuild, so a later call with RefreshReport
    ''' ticked takes the short branch and leaves the list as it is.
    ''' </summary>
    Public Sub LoadMonthly_Acc_Close_Bal(ByRef LableHading As System.Windows.Forms.Label, ByRef Label11 As System.Windows.Forms.Label, ByVal PrgressBar As System.Windows.Forms.ProgressBar, ByRef MastList As System.Windows.Forms.ListView, ByRef ReportFilters As System.Collections.ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As System.Windows.Forms.Label, ByRef Lbl_Header3 As System.Windows.Forms.Label, ByRef Lbl_Header4 As System.Windows.Forms.Label, ByRef Lbl_Header5 As System.Windows.Forms.Label, ByRef Lbl_Footer1 As System.Windows.Forms.Label, ByRef Lbl_Footer2 As System.Windows.Forms.Label, ByRef Lbl_Footer3 As System.Windows.Forms.Label, ByRef Lbl_Footer4 As System.Windows.Forms.Label, ByRef SelectedMaster() As String, ByRef RefreshReport As System.Windows.Forms.CheckBox, ByRef ReportReload As Boolean)

        If RefreshReport.Checked = True And ReportReload = True Then
            ReportState.tmpentercnt = True
            ReportState.reportAbort = True
            PrgressBar.Visible = False

            Application.DoEvents()
        Else
            ' Setting this first marks the report as loaded, so the next refreshed call does not
            ' rebuild it.
            ReportReload = True

            Dim TotalRate As Double
            Dim rat As String

            Dim holdVar2 As Object
            Dim hold_opening As Object

            Dim SQLQuery As String
            Dim itmcnt2 As Integer
            Dim TotMast As ListViewItem
            Dim fld_name As String
            LableHading.Text = "Trial Balance"

            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()
            Call ReportFormatCreator(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

            Dim RS1, RS2, RS3 As Recordset
            RS2 = New Recordset

            MastList.Columns.Add("Month", 150, HorizontalAlignment.Left)
            MastList.Columns.Add("Debit (Dr)", 330, HorizontalAlignment.Right)
            MastList.Columns.Add("Credit (Cr)", 330, HorizontalAlignment.Right)
            MastList.Columns.Add("Balance", 300, HorizontalAlignment.Right)
            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True
            Call ApplyColumnWidths("monthlyAccCloseal", MastList)

            Dim a(10) As String
            Call ReportFormatCreator(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

            Dim d2 As Date
            Dim c As String = ""
            d2 = ReportState.Comp_BooksFrom_Roman

            ' Finds the start month among the twelve months counted from the books-from date. For
            ' example, if the books start on 1 April and the filter is "June", the match comes at
            ' i1 = 2, and c becomes "dated < 1 June" of that year. The Acc_Model model gets a
            ' #-delimited date and other models get a quoted string, each in its own format. If no
            ' month matches, c stays empty.
            For i1 As Integer = 0 To 11
                If ReportState.Comp_CompanyDateType = DateFormatTag Then

                    If ReportFilters(1) = Get_Month(Month(DateAdd(DateInterval.Month, i1, d2))) Then
                        If DatabaseHandles.ActiveModel = "Acc_Model" Then
                            c = "dated < #" & Format(CDate(CheckDateFormate(ReportFilters(1))), "dd-MMM-yyyy") & "# "
                        Else
                            c = "dated < '" & Format(CDate(CheckDateFormate(ReportFilters(1))), "dd-MM-yyyy") & "' "
                        End If
                        Exit For
                    End If
                Else

                    If ReportFilters(1) = MonthName(Month(DateAdd(DateInterval.Month, i1, d2)), False) Then
                        If DatabaseHandles.ActiveModel = "Acc_Model" Then
                            c = "dated < #" & Format(DateAdd(DateInterval.Month, i1, d2), "MM\/dd\/yyyy") & "# "
                        Else
                            c = "dated < '" & Format(DateAdd(DateInterval.Month, i1, d2), "yyyyMMdd") & "' "
                        End If
                        Exit For
                    End If
                End If

            Next

            ' Single quotes are doubled, so a name containing an apostrophe stays inside its SQL
            ' string literal.
            Dim AccName As String = Replace(CStr(ReportFilters(0)), "'", "''")

            ' Looks up every account with mastertype 2 whose name or alias equals the filter. Only
            ' the first row's v12 is read below.
            rat = "Select code,v12 from master1 where code in (select code from master1 where mastertype=2 and (name='" & AccName & "' or alias='" & AccName & "' ))"

            RS2 = AppGlobals.QueryExecutor.RunSqlQueryReturn(rat, 1)
            RS3 = New Recordset

            Dim sef As String

            ' Adds up v3 over all postings dated before the start month. This is the part of the
            ' opening balance that comes from transactions rather than from v12.
            sef = "Select mastercode1,sum(v3) as bal from tran2 where mastercode1 in (select code from master1 where mastertype=2 and (name='" & AccName & "' or alias='" & AccName & "' )) and " & c & " group by mastercode1"
            RS3 = AppGlobals.QueryExecutor.RunSqlQueryReturn(sef, 1)

            If RS3.RecordCount > 0 Then
                If Not IsDBNull(RS3.Fields("bal").Value) Then
                    hold_opening = NumberToWords.FormatAmount2(CDbl(RS3.Fields("bal").Value), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                Else
                    hold_opening = 0
                End If
            Else
                hold_opening = 0
            End If
            ' With no account of that name or alias, the opening v12 is 0.
            If RS2.EOF Then
                holdVar2 = 0
            Else
                holdVar2 = RS2.Fields("v12").Value
            End If

            Lbl_Header4.Text = "AccountName : " & ReportFilters(0)

            ' The header opening balance is v12 plus the postings before the start month, the
            ' same value that seeds the running balance.
            Lbl_Header5.Text = "Opening Bal : " & ReportBalance(CDbl(holdVar2) + CDbl(hold_opening), Label11)

            Dim d1 As String = ""
            Dim d4 As String = ""



            ' Works the same way as the loop above, but builds the lower bound, so that rows on or
            ' after the start month are included.
            For i1 As Integer = 0 To 11
                If ReportState.Comp_CompanyDateType = DateFormatTag Then

                    If ReportFilters(1) = Get_Month(Month(DateAdd(DateInterval.Month, i1, d2))) Then
                        If DatabaseHandles.ActiveModel = "Acc_Model" Then
                            d1 = "dated >= #" & Format(CDate(CheckDateFormate(ReportFilters(1))), "dd-MMM-yyyy") & "# "
                        Else
                            d1 = "dated >= '" & Format(CDate(CheckDateFormate(ReportFilters(1))), "dd-MM-yyyy") & "' "
                        End If
                        Exit For
                    End If
                Else

                    If ReportFilters(1) = MonthName(Month(DateAdd(DateInterval.Month, i1, d2)), False) Then
                        If DatabaseHandles.ActiveModel = "Acc_Model" Then
                            d1 = " dated >= #" & Format(DateAdd(DateInterval.Month, i1, d2), "MM\/dd\/yyyy") & "# "
                        Else
                            d1 = " dated >= '" & Format(DateAdd(DateInterval.Month, i1, d2), "yyyyMMdd") & "' "
                        End If
                        Exit For
                    End If
                End If

            Next

            ' Builds the upper bound from the end month. In the month-name branch it uses i1 + 1
            ' with "<", which makes the whole end month inclusive. For example, with books from 1
            ' April and an end month of "March", i1 = 11 and the bound is 1 April of the next
            ' year.
            For i1 As Integer = 0 To 11
                If ReportState.Comp_CompanyDateType = DateFormatTag Then

                    If ReportFilters(2) = Get_Month(Month(DateAdd(DateInterval.Month, i1, d2))) Then
                        If DatabaseHandles.ActiveModel = "Acc_Model" Then
                            d4 = "dated < #" & Format(CDate(CheckEndDateFormate(ReportFilters(2))), "dd-MMM-yyyy") & "# "
                        Else
                            d4 = "dated < '" & Format(CDate(CheckEndDateFormate(ReportFilters(2))), "dd-MM-yyyy") & "' "
                        End If
                        Exit For
                    End If
                Else

                    If ReportFilters(2) = MonthName(Month(DateAdd(DateInterval.Month, i1, d2)), False) Then
                        If DatabaseHandles.ActiveModel = "Acc_Model" Then
                            d4 = " dated < #" & Format(DateAdd(DateInterval.Month, i1 + 1, d2), "MM\/dd\/yyyy") & "# "
                        Else
                            d4 = " dated < '" & Format(DateAdd(DateInterval.Month, i1 + 1, d2), "yyyyMMdd") & "' "
                        End If
                        Exit For
                    End If
                End If

            Next

            RS1 = New Recordset

            ' The inner query groups by month, account and date, and its two subqueries split each
            ' day's v3 by sign: negative amounts become debitbal and positive amounts become
            ' creditbal. The outer query then sums these per month, so each result row gives m,
            ' the net balance, dr and cr for one month.
            SQLQuery = " select m, sum(bal) as balance, mastercode1,sum(debitbal) as dr, sum(creditbal) as cr from( SELECT month(dated) as m, sum(v3) as bal, mastercode1, "
            SQLQuery = SQLQuery & " (select sum(v3) from tran2 as t where t.mastercode1=tran2.mastercode1 and v3<0 and  t.dated =tran2.dated) AS debitbal, "
            SQLQuery = SQLQuery & " (select sum(v3) from tran2 as t where t.mastercode1=tran2.mastercode1 and v3>0 and  t.dated =tran2.dated ) AS creditbal "
            SQLQuery = SQLQuery & " FROM tran2 "

            SQLQuery = SQLQuery & " WHERE mastercode1 in (select code from master1 where mastertype=2 and (name='" & AccName & "' or alias='" & AccName & "' )) and " & d1 & " and " & d4 & " "

            SQLQuery = SQLQuery & " GROUP BY month(dated), mastercode1, dated ) as v group by m,mastercode1"

            RS1 = AppGlobals.QueryExecutor.RunSqlQueryReturn(SQLQuery, 1)

            Dim LSec As Object
            itmcnt2 = 1
            TotalRate = 0
            ProgressCounter = 1

            ' Each result row becomes one ListView row. The running balance in TotalRate carries
            ' over from one month to the next.
            Do While Not RS1.EOF

                ' If the abort flag is set while rows are loading, the method returns at once and
                ' keeps the rows added so far.
                If ReportState.reportAbort Then Exit Sub

                ' The counter starts at 1 and goes up after each use, so with 4 rows the bar shows
                ' 25, 50, 75 and 100.
                PrgressBar.Value = CInt(ProgressCounter / RS1.RecordCount * 100)
                ProgressCounter = ProgressCounter + 1

                a(0) = ""   ''month
                a(1) = ""   ''debit
                a(2) = ""   '' credit
                a(3) = ""   ''balance
                a(4) = ""   '' Blank.

                If Not IsDBNull(RS1.Fields("balance").Value) Then
                    ' The month's net balance is first formatted to the currency's decimal places
                    ' and then added as a number, so its rounding is applied before it enters
                    ' TotalRate.
                    LSec = NumberToWords.FormatAmount2(CDbl(RS1.Fields("balance").Value), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                Else
                    LSec = 0
                End If


                ' The first row seeds the running balance with v12 of the account row and the
                ' postings before the start month before adding its own month. itmcnt2 becomes 2
                ' after that row, so every later month only adds its own balance.
                If itmcnt2 = 1 Then
                    TotalRate = TotalRate + holdVar2 + CDbl(hold_opening) + LSec


                Else
                    TotalRate = TotalRate + LSec


                End If


                ' Field 0 is the month number m. It is shown through Get_Month or GetMonthName
                ' depending on the company's date type.
                If ReportState.Comp_CompanyDateType = DateFormatTag Then
                    a(0) = Get_Month(CInt(RS1.Fields(0).Value))
                Else
                    a(0) = GetMonthName(CInt(RS1.Fields(0).Value), False)
                End If

                If Not IsDBNull(RS1.Fields("dr").Value) Then
                    ' Debits are stored as negative v3, so the sign is flipped to show a positive
                    ' amount. The footer total is held as a formatted string: a blank value is
                    ' treated as 0, then converted back to a number, added to and formatted again.
                    a(1) = NumberToWords.FormatAmount2(RS1.Fields("dr").Value * -1, 2)

                    If Len(Trim(Throw_Total_Footer(1))) = 0 Then _
                    Throw_Total_Footer(1) = 0
                    Throw_Total_Footer(1) = NumberToWords.FormatAmount2((CDbl(Throw_Total_Footer(1)) + CDbl(RS1.Fields("dr").Value * -1)), 2)
                Else
                    ' A month with no debits still shows 0.00, and the footer total is formatted
                    ' again unchanged.
                    a(1) = NumberToWords.FormatAmount2(0, 2)
                    If Len(Trim(Throw_Total_Footer(1))) = 0 Then _
                     Throw_Total_Footer(1) = 0
                    Throw_Total_Footer(1) = NumberToWords.FormatAmount2((CDbl(Throw_Total_Footer(1)) + 0), 2)

                End If

                If Not IsDBNull(RS1.Fields("cr").Value) Then

                    ' Credits are already positive, so they are shown and added to
                    ' Throw_Total_Footer(2) without a change of sign.
                    a(2) = NumberToWords.FormatAmount2(RS1.Fields("cr").Value, 2)

                    If Len(Trim(Throw_Total_Footer(2))) = 0 Then _
                       Throw_Total_Footer(2) = 0
                    Throw_Total_Footer(2) = NumberToWords.FormatAmount2((CDbl(Throw_Total_Footer(2)) + CDbl(RS1.Fields("cr").Value)), 2)

                Else
                    a(2) = NumberToWords.FormatAmount2(0, 2)
                    If Len(Trim(Throw_Total_Footer(2))) = 0 Then _
                          Throw_Total_Footer(2) = 0
                    Throw_Total_Footer(2) = NumberToWords.FormatAmount2((CDbl(Throw_Total_Footer(2)) + 0), 2)
                End If

                a(3) = ReportBalance(TotalRate, Label11)
                ' This is overwritten on every row, so once the loop ends it shows the balance of
                ' the last month returned.
                Lbl_Footer4.Text = "Closing Bal : " & ReportBalance(TotalRate, Label11)

                If ReportState.Comp_CompanyDateType = DateFormatTag Then
                    fld_name = Get_Month(CInt(RS1.Fields(0).Value))
                Else
                    fld_name = GetMonthName(CInt(RS1.Fields(0).Value), False)
                End If


                TotMast = New ListViewItem(a)
                ' The tag is a semicolon-separated string starting with "Rep5026". It holds the
                ' account's name, looked up from mastercode1, and the month name twice, followed
                ' by fixed flag values.
                TotMast.Tag = "Rep5026;" & AppGlobals.MasterData.MasterCode2Name(CLng(RS1.Fields("mastercode1").Value)) & ";" & fld_name & ";" & fld_name & ";Name;Single Account (Auto);" & "N;N;N;N;N;N;" & "All Entries;N;N;N;N;N;"

                MastList.Items.Add(TotMast)

                RS1.MoveNext()

                ' This is set only after the first row has been added, so the opening amounts are
                ' added to TotalRate exactly once.
                itmcnt2 = 2

            Loop

            ' These are the same final settings as the short branch, so a rebuilt report and a
            ' skipped one leave the flags and the progress bar in the same state.
            ReportState.tmpentercnt = True
            ReportState.reportAbort = True
            PrgressBar.Visible = False

            Application.DoEvents()

        End If

    End Sub



End Class
