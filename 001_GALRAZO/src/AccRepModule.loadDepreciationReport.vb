' Builds a depreciation chart in a ListView, with one row per fixed-asset account. Each row shows
' the opening balance, additions in the first and second half of the book year, credits, the
' closing balance, the computed depreciation, the depreciation actually posted, and the
' written-down value. Running totals for each column are kept as formatted text in
' Throw_Total_Footer. The method works as a toggle: when the refresh checkbox is checked and a
' load has already run, it only stops and hides the progress bar. Otherwise it reads the asset
' accounts from master1, then runs two tran2 queries for each account to cover the current book
' year.
Partial Public Class AccRepModule
    Public Sub loadDepreciationReport(ByRef LableHading As Windows.Forms.Label, ByVal PrgressBar As Windows.Forms.ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Windows.Forms.Label, ByRef Lbl_Header3 As Windows.Forms.Label, ByRef Lbl_Header4 As Windows.Forms.Label, ByRef Lbl_Header5 As Windows.Forms.Label, ByRef Lbl_Footer1 As Windows.Forms.Label, ByRef Lbl_Footer2 As Windows.Forms.Label, ByRef Lbl_Footer3 As Windows.Forms.Label, ByRef Lbl_Footer4 As Windows.Forms.Label, ByRef SelectedMaster() As String, ByRef RefreshReport As Windows.Forms.CheckBox, ByRef ReportReload As Boolean)
        Dim row() As String
        ' The report is rebuilt only when at least one of these two is False, so this branch just
        ' sets the shared flags as they are after a finished run.
        If RefreshReport.Checked = True And ReportReload = True Then
            ReportState.tmpentercnt = True
            ReportState.reportAbort = True
            PrgressBar.Visible = False
            Windows.Forms.Application.DoEvents()
        Else
            ' ReportReload is set before any rows are built, so the next call with the checkbox
            ' checked takes the stop branch above.
            ReportReload = True
            LableHading.Text = "Depreciation Chart as per IT Act"
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()
            envelopline(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            MastList.Columns.Add("Srno.", 70, Windows.Forms.HorizontalAlignment.Left)
            MastList.Columns.Add("Fixed Assets Acc", 150, Windows.Forms.HorizontalAlignment.Left)
            MastList.Columns.Add("Dep. %", 90, Windows.Forms.HorizontalAlignment.Right)
            MastList.Columns.Add("Op. Balance", 100, Windows.Forms.HorizontalAlignment.Right)
            MastList.Columns.Add("Addition 1st Half", 140, Windows.Forms.HorizontalAlignment.Right)
            MastList.Columns.Add("Addition 2nd Half", 140, Windows.Forms.HorizontalAlignment.Right)
            MastList.Columns.Add("Sold/Removed", 130, Windows.Forms.HorizontalAlignment.Right)
            MastList.Columns.Add("Balance", 90, Windows.Forms.HorizontalAlignment.Right)
            MastList.Columns.Add("Dep. Amount", 100, Windows.Forms.HorizontalAlignment.Right)
            MastList.Columns.Add("Dep. Charged", 100, Windows.Forms.HorizontalAlignment.Right)
            MastList.Columns.Add("Written Down Value", 120, Windows.Forms.HorizontalAlignment.Right)
            MastList.View = Windows.Forms.View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True
            Lbl_Header4.Text = "Depreciation ACC : " & ReportFilters(0)
            ' row has 21 entries (0 to 20), and only indices 0 to 10 map onto the eleven columns
            ' added above.
            ReDim row(20)
            FetchFromDB("DepreciationReport", MastList)
            Dim mastRs As New ADODB.Recordset
            Dim tmpRs As New ADODB.Recordset
            Dim FaRs As New ADODB.Recordset
            Dim mastQuery, tmpQuery As String
            ' opb is v12, the account's own opening figure. opnAmt adds v8 from trantype 0 entries
            ' dated before the book start, and leaves out any voucher that also touches account
            ' 1090, which is the account summed later as depreciation charged.
            mastQuery = "select code,name,v12 as opb"
            mastQuery = mastQuery & ",(select sum(v8) from tran2 where mastercode1=master1.code and trantype=0 and dated<" & SqlFormatter.funcGetStartDate(ReportState.Comp_BooksFrom_Roman, 0, False) & "  and vchcode not in (select t2.vchcode from tran2 as t2 where t2.mastercode1=1090 group by t2.vchcode)) as opnAmt "
            ' The text "-1" is appended straight after the returned group list, so that text must
            ' be empty or end in a comma for the IN clause to parse. v26 and v27 are used below as
            ' the first-half and second-half depreciation rates.
            mastQuery = mastQuery & ",v26,v27 from master1 where parentGrp in (" & FetchIndirectExpGrp(104) & "-1) and mastertype=2 order by name "
            mastRs = AppGlobals.QueryExecutor.RunSqlQueryReturn(mastQuery, 1)
            tmpCntr = 1
            Dim srNo As Integer = 1
            Dim OpeningBalace, CurMonth_Inc, Nxt_Mon_Inc, Curyr_Dep_Amt, addition, Prev_Sold As Double
            Dim tot_DepAmt, tot_balance, tot_sold, tot_wdvbal As Double
            OpeningBalace = 0
            CurMonth_Inc = 0
            Nxt_Mon_Inc = 0
            addition = 0
            Prev_Sold = 0
            tot_sold = 0
            tot_DepAmt = 0
            tot_wdvbal = 0
            Curyr_Dep_Amt = 0
            Dim ListItm As ListViewItem
            ' With no matching accounts, no rows are added, but the closing flag updates still
            ' run.
            If mastRs.RecordCount > 0 Then
                While mastRs.EOF = False
                    ' An abort returns at once. Rows already added stay in the list, and the flag
                    ' updates at the end are skipped.
                    If ReportState.reportAbort Then
                        Exit Sub
                    End If
                    ' Progress example: on the 3rd of 8 records, 3/8*100 = 37.5, and the Integer
                    ' Value rounds this to 38.
                    PrgressBar.Value = (tmpCntr / mastRs.RecordCount) * 100
                    tmpCntr = tmpCntr + 1
                    For j As Integer = 0 To 19
                        row(j) = ""
                    Next
                    ' These tot_ variables hold per-row values and are cleared for each account;
                    ' the cross-row totals live only in Throw_Total_Footer.
                    OpeningBalace = 0
                    CurMonth_Inc = 0
                    Nxt_Mon_Inc = 0
                    addition = 0
                    Prev_Sold = 0
                    tot_sold = 0
                    tot_balance = 0
                    tot_DepAmt = 0
                    tot_wdvbal = 0
                    Curyr_Dep_Amt = 0
                    If Not IsDBNull(mastRs.Fields("opb").Value) Then
                        OpeningBalace = mastRs.Fields("opb").Value
                    End If
                    If Not IsDBNull(mastRs.Fields("opnAmt").Value) Then
                        OpeningBalace = OpeningBalace + mastRs.Fields("opnAmt").Value
                    End If
                    If Not IsDBNull(mastRs.Fields("v26").Value) Then
                        CurMonth_Inc = mastRs.Fields("v26").Value
                    End If
                    If Not IsDBNull(mastRs.Fields("v27").Value) Then
                        Nxt_Mon_Inc = mastRs.Fields("v27").Value
                    End If

                    ' Gets the current book year's debits (v6) and credits (v7) for this account,
                    ' grouped by date. The year runs from the book start up to, but not including,
                    ' the same date one year later. Vouchers touching account 1090 are excluded,
                    ' as in the opening query.
                    tmpQuery = " select dated,sum(v6) as Dramt,sum(v7) as Cramt from tran2 where mastercode1=" & mastRs.Fields("code").Value & ""
                    tmpQuery = tmpQuery & " and dated >= " & SqlFormatter.funcGetStartDate(ReportState.Comp_BooksFrom_Roman, 0, False) & " and dated < " & SqlFormatter.funcGetStartDate(DateAdd(DateInterval.Year, 1, ReportState.Comp_BooksFrom_Roman), 0, False) & ""
                    tmpQuery = tmpQuery & " and trantype=0 and vchcode not in (select t2.vchcode from tran2 as t2 where t2.mastercode1=1090 group by t2.vchcode) group by dated order by dated"
                    tmpRs = AppGlobals.QueryExecutor.RunSqlQueryReturn(tmpQuery, 1)
                    While tmpRs.EOF = False
                        ' Debits dated before book start plus six months count as first-half
                        ' additions. Later debits go into Prev_Sold, which fills the "Addition 2nd
                        ' Half" column. For example, with books from 1 April, 30 September is
                        ' first half and 1 October is second half.
                        If tmpRs.Fields("dated").Value < DateAdd(DateInterval.Month, 6, ReportState.Comp_BooksFrom_Roman) Then
                            If Not IsDBNull(tmpRs.Fields("Dramt").Value) Then
                                addition = addition + tmpRs.Fields("Dramt").Value
                            End If
                        Else
                            If Not IsDBNull(tmpRs.Fields("Dramt").Value) Then
                                Prev_Sold = Prev_Sold + tmpRs.Fields("Dramt").Value
                            End If
                        End If
                        ' Credits from both halves add to tot_sold, shown as Sold/Removed.
                        If Not IsDBNull(tmpRs.Fields("Cramt").Value) Then
                            tot_sold = tot_sold + tmpRs.Fields("Cramt").Value
                        End If
                        tmpRs.MoveNext()
                    End While
                    ' Sums v8 on account 1090 across vouchers that also involve this asset, with
                    ' one row per date. The sum is negated below so that it appears as Dep.
                    ' Charged.
                    tmpQuery = " select sum(v8) as Dramt from tran2 where mastercode1=1090"
                    tmpQuery = tmpQuery & " and dated >= " & SqlFormatter.funcGetStartDate(ReportState.Comp_BooksFrom_Roman, 0, False) & " and dated < " & SqlFormatter.funcGetStartDate(DateAdd(DateInterval.Year, 1, ReportState.Comp_BooksFrom_Roman), 0, False) & ""
                    tmpQuery = tmpQuery & " and trantype=0 and vchcode in (select t2.vchcode from tran2 as t2 where t2.mastercode1=" & mastRs.Fields("code").Value & " group by t2.vchcode) group by dated order by dated"
                    FaRs = AppGlobals.QueryExecutor.RunSqlQueryReturn(tmpQuery, 1)
                    While FaRs.EOF = False
                        If Not IsDBNull(FaRs.Fields("Dramt").Value) Then
                            Curyr_Dep_Amt = Curyr_Dep_Amt + FaRs.Fields("Dramt").Value
                        End If
                        FaRs.MoveNext()
                    End While
                    Curyr_Dep_Amt = Curyr_Dep_Amt * -1
                    row(0) = srNo
                    srNo = srNo + 1
                    row(1) = mastRs.Fields("Name").Value
                    row(2) = NumberToWords.funcCurrformat(CurMonth_Inc, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace) & " %"
                    ' The opening balance is negated here, before it is displayed and before every
                    ' later calculation uses it.
                    OpeningBalace = OpeningBalace * -1
                    row(3) = NumberToWords.funcCurrformat(OpeningBalace, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                    ' A blank footer entry is treated as zero. The running total is then stored
                    ' back as formatted text, and the next addition converts that text back to a
                    ' Double, so this depends on funcCurrformat output being convertible.
                    If Len(Trim(Throw_Total_Footer(3))) = 0 Then
                        Throw_Total_Footer(3) = 0
                    End If
                    Throw_Total_Footer(3) = NumberToWords.funcCurrformat(Throw_Total_Footer(3) + OpeningBalace, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                    row(4) = NumberToWords.funcCurrformat(addition, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(4))) = 0 Then
                        Throw_Total_Footer(4) = 0
                    End If
                    Throw_Total_Footer(4) = NumberToWords.funcCurrformat(Throw_Total_Footer(4) + addition, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                    row(5) = NumberToWords.funcCurrformat(Prev_Sold, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(5))) = 0 Then
                        Throw_Total_Footer(5) = 0
                    End If
                    Throw_Total_Footer(5) = NumberToWords.funcCurrformat(Throw_Total_Footer(5) + Prev_Sold, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                    row(6) = NumberToWords.funcCurrformat(tot_sold, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(6))) = 0 Then
                        Throw_Total_Footer(6) = 0
                    End If
                    Throw_Total_Footer(6) = NumberToWords.funcCurrformat(Throw_Total_Footer(6) + tot_sold, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                    ' Example: opening 100000, first half 20000, second half 10000, sold 5000
                    ' gives a balance of 125000.
                    tot_balance = OpeningBalace + addition + Prev_Sold - tot_sold
                    row(7) = NumberToWords.funcCurrformat(tot_balance, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(7))) = 0 Then
                        Throw_Total_Footer(7) = 0
                    End If
                    Throw_Total_Footer(7) = NumberToWords.funcCurrformat(Throw_Total_Footer(7) + tot_balance, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                    ' When the opening balance plus first-half additions is non-zero, credits
                    ' reduce the first-half base. With rates 15 and 7.5: (120000 - 5000) * 0.15 =
                    ' 17250, plus 10000 * 0.075 = 750, giving 18000.
                    If Not (OpeningBalace + addition = 0) Then
                        tot_DepAmt = (OpeningBalace + addition - tot_sold) * (CurMonth_Inc / 100)
                    End If
                    ' When there is no opening or first-half amount, credits reduce the
                    ' second-half base instead. Example: (10000 - 2000) * 7.5 / 100 = 600.
                    If OpeningBalace + addition = 0 Then
                        tot_DepAmt = tot_DepAmt + ((Prev_Sold - tot_sold) * (Nxt_Mon_Inc / 100))
                    Else
                        tot_DepAmt = tot_DepAmt + (Prev_Sold * (Nxt_Mon_Inc / 100))
                    End If
                    row(8) = NumberToWords.funcCurrformat(tot_DepAmt, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(8))) = 0 Then
                        Throw_Total_Footer(8) = 0
                    End If
                    Throw_Total_Footer(8) = NumberToWords.funcCurrformat(Throw_Total_Footer(8) + tot_DepAmt, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                    ' The written-down value subtracts the computed depreciation, not the posted
                    ' amount. For the example above, 125000 - 18000 = 107000.
                    tot_wdvbal = tot_balance - tot_DepAmt
                    ' This column shows what was actually posted through account 1090, which can
                    ' differ from the computed figure in column 8.
                    row(9) = NumberToWords.funcCurrformat(Curyr_Dep_Amt, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(9))) = 0 Then
                        Throw_Total_Footer(9) = 0
                    End If
                    Throw_Total_Footer(9) = NumberToWords.funcCurrformat(Throw_Total_Footer(9) + Curyr_Dep_Amt, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                    row(10) = NumberToWords.funcCurrformat(tot_wdvbal, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(10))) = 0 Then
                        Throw_Total_Footer(10) = 0
                    End If
                    Throw_Total_Footer(10) = NumberToWords.funcCurrformat(Throw_Total_Footer(10) + tot_wdvbal, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                    ListItm = New ListViewItem(row)
                    ' The Tag is a semicolon-separated string holding the account name and the
                    ' book-year range. The end date is the start plus one year minus one day, so
                    ' books from 1 April end on 31 March.
                    ListItm.Tag = "OpenOptionalBox;ONE;;" & mastRs.Fields("Name").Value & ";" & ReportState.Comp_BooksFrom_Roman & ";" & ReportState.Comp_BooksFrom_Roman.AddYears(1).AddDays(-1) & ";Name;Full Voucher Details;Y;Y;Y;Y;Y;Y;Y;Y;Y;All Entries;"
                    MastList.Items.Add(ListItm)
                    mastRs.MoveNext()
                End While
            End If
            ' These are the same flag and progress bar updates as in the stop branch, run here
            ' after every account has been processed.
            ReportState.tmpentercnt = True
            ReportState.reportAbort = True
            PrgressBar.Visible = False
            Windows.Forms.Application.DoEvents()
        End If
    End Sub
End Class
