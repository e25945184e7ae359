' Builds an interest ledger for one account's bills into a ListView. A single query fetches each
' bill row (method new ref., Append Ref. or Advance) with its net balance over the period. For
' each bill, a second query finds its adjustment dates, and interest is computed from the amount,
' the days outstanding and the rate. Report settings are read by position from ReportFilters:
' account name at 0, period at 1 and 2, the interest as-on date at 3, rate at 4, rate period at 5,
' a divisor at 6, a day count at 8, the rounding mode at 10 and the bill side at 11. Interest
' totals accumulate into Throw_Total_Footer, and the shared ReportOptions flags are set when the
' report finishes.
Imports ADODB
Imports System.Data.SqlClient
Imports System.Math
Imports System.Data.OleDb
Imports System.Management
Partial Public Class AccRepModule

    Public Sub loadInterestLedgerBills(ByRef LableHading As Label, ByVal PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' When the refresh box is ticked and the report has already been loaded once, nothing is
        ' rebuilt. The same completion flags as the normal end are set, and the ListView is left
        ' as it was.
        If RefreshReport.Checked = True And ReportReload = True Then
            StockValuationReport.ReportOptions.tmpentercnt = True
            StockValuationReport.ReportOptions.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            Exit Sub

        End If

        ' Marks the report as loaded through the ByRef argument, so a later call with the refresh
        ' box ticked takes the early exit above.
        ReportReload = True
        ' Slot 11 selects the side: only the exact text "Bill Receivable" gives receivables, and
        ' any other value is treated as payable, both here and in the amount sign filter of the
        ' query.
        If ReportFilters.Item(11) = "Bill Receivable" Then
            LableHading.Text = "Interest Ledger (Bill Receivable)"
        Else
            LableHading.Text = "Interest Ledger (Bill Payable)"
        End If
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()

        StockValuationReport.ClearHeaderFooter(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        ' The eight columns match the per-bill row array, which fills positions 0 to 7 in this
        ' order. The interest lands at index 7, which is also the footer slot that holds its
        ' running total.
        MastList.Columns.Add("Ref. No.", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("Type", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("Due Date", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("Bal. Amount", 100, HorizontalAlignment.Right)
        MastList.Columns.Add("Paid on", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("Days", 100, HorizontalAlignment.Right)
        MastList.Columns.Add("Interest", 100, HorizontalAlignment.Right)

        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        StockValuationReport.ClearHeaderFooter(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        Dim ReDueValue(20) As String
        ' Runs after the columns are added, so any settings it applies to MastList find all eight
        ' columns in place.
        Call StockValuationReport.LoadColumnSettings("InterestLedgerBills", MastList)
        Lbl_Header2.Text = "Account Name : " & ReportFilters.Item(0)
        If StockValuationReport.ReportOptions.Comp_CompanyDateType = StockValuationReport.DateFormatTag Then
            Lbl_Header3.Text = "From : " & FormatCompanyDate(ReportFilters.Item(1)) & " To : " & FormatCompanyDate(ReportFilters.Item(2))
        Else
            Lbl_Header3.Text = "From : " & Format(CDate(ReportFilters.Item(1)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters.Item(2)), "dd-MM-yyyy")
        End If

        Lbl_Header4.Text = "Interest Rate : " & ReportFilters.Item(4) & " %"
        Lbl_Header5.Text = "Interest As On : " & ReportFilters.Item(3)
        Dim Total As Double = 0
        Dim TempAmt As Double = 0
        Dim TempDiff As Double = 0
        Dim ItemCount As Integer = 0
        Dim Interest As Double = 0
        Dim DiffIntAmt As Double = 0
        Dim TmpQuery As String
        ' The amnt column is the negated stored amount. The BalAmt subquery sums the negated
        ' amounts of every row of any method that shares the bill's reference number, ref code,
        ' currency and account within the period. It is therefore zero when adjustments in the
        ' period fully offset the bill.
        TmpQuery = " select mastercode,(select Name from master1 where code=masteropening.mastercode)as Account," _
       & " refno,refcode,CurrCode,vchtype,dated,duedate,(amount*-1) as amnt,(orginalbillamt) as orgamnt," _
       & " (select sum(amount*-1) from masteropening as m1 where m1.refno=masteropening.refno and m1.mastercode=masteropening.mastercode" _
       & " and m1.CurrCode=masteropening.CurrCode and m1.refcode=masteropening.refcode "
        TmpQuery = TmpQuery & " and dated >= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters.Item(1)), 0, False) & " and dated <= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters.Item(2)), 0, False) & "  " _
                               & " ) as BalAmt  " _
                               & " from masteropening where method in('new ref.','Append Ref.','Advance') "
        ' Receivable bills are selected by positive stored amounts and payable ones by negative
        ' amounts, so amnt comes out negative for receivables and positive for payables.
        If ReportFilters.Item(11) = "Bill Receivable" Then
            TmpQuery = TmpQuery & " and amount>0 "
        Else
            TmpQuery = TmpQuery & " and amount<0 "
        End If
        TmpQuery = TmpQuery & " and dated >= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters.Item(1)), 0, False) & " and dated <= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters.Item(2)), 0, False) & "  "
        ' Sorting by date, then ref code and currency, gives the display order of the ledger rows.
        TmpQuery = TmpQuery & " and mastercode in (" & AppGlobals.MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & ") order by dated,refcode,CurrCode "
        Dim rsTemp As New Recordset
        rsTemp = AppGlobals.QueryExecutor.RunSqlQueryReturn(TmpQuery, 1)
        Dim rsTran As Recordset
        Dim TmpQuery2 As String
        Dim TmpQuery3 As String
        Dim rsTmpDate1 As Recordset
        Dim curDate, BillDate As String

        Dim INITdate As Date
        Dim CurDate1 As String
        ProgressCounter = 1
        While rsTemp.EOF = False

            If StockValuationReport.ReportOptions.reportAbort = True Then
                Exit Sub
            End If
            ' The counter starts at 1, so with 4 bills the bar reads 25, 50, 75 and 100.
            PrgressBar.Value = (ProgressCounter / rsTemp.RecordCount) * 100
            ProgressCounter = ProgressCounter + 1
            TmpQuery2 = "select vchcode,vchtype,dated,narration,amount "
            TmpQuery2 = TmpQuery2 & " ,(select seriescode from tran1 where vchcode=masteropening.vchcode ) as seriescode "
            ' Single quotes in the reference number are doubled before it is embedded; the numeric
            ' keys are inserted unquoted.
            TmpQuery2 = TmpQuery2 & "  from masteropening  where refno='" & Replace(rsTemp.Fields("refno").Value & "", "'", "''") & "' and refcode=" & rsTemp.Fields("refcode").Value & " and CurrCode=" & rsTemp.Fields("CurrCode").Value & " and method = 'Adj. Ref.' and mastercode=" & rsTemp.Fields("mastercode").Value & ""
            rsTran = New Recordset
            rsTran = AppGlobals.QueryExecutor.RunSqlQueryReturn(TmpQuery2, 1)
            ' Only the date of the last adjustment row returned is kept in CurDate1. It serves as
            ' the paid-on date and as the end of the day count for a settled bill.
            If rsTran.EOF = False Then
                While rsTran.EOF = False
                    CurDate1 = Format(rsTran.Fields("dated").Value, "dd-MM-yyyy")
                    rsTran.MoveNext()
                End While
            End If
            Interest = 0
            DiffIntAmt = 0
            TmpQuery3 = "select top 1 dated from tran2 where mastercode1=" & AppGlobals.MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and dated > " & AppGlobals.MasterData.getLongDate(rsTemp.Fields("dated").Value) & " group by dated order by dated "
            rsTmpDate1 = New Recordset
            rsTmpDate1 = AppGlobals.QueryExecutor.RunSqlQueryReturn(TmpQuery3, 1)
            If rsTmpDate1.RecordCount > 0 Then
                If StockValuationReport.ReportOptions.Comp_CompanyDateType = StockValuationReport.DateFormatTag Then

                    curDate = FormatCompanyDate(rsTmpDate1.Fields("dated").Value)
                Else
                    curDate = Format(rsTmpDate1.Fields("dated").Value, "dd-MM-yyyy")
                End If
            Else
                INITdate = ReportFilters.Item(3)
                curDate = Format(INITdate.AddDays(1), "dd-MM-yyyy")
            End If
            TempDiff = 0
            If StockValuationReport.ReportOptions.Comp_CompanyDateType = StockValuationReport.DateFormatTag Then
                BillDate = FormatCompanyDate(rsTemp.Fields("dated").Value)
            Else
                BillDate = Format(rsTemp.Fields("dated").Value, "dd-MM-yyyy")
            End If


            ' A zero balance means the bill was settled in the period, so the days run from the
            ' bill date to its last adjustment date. Otherwise they run to the as-on date in slot
            ' 3. For example, a bill dated 01-04 with an as-on date of 30-04 gives 29 days before
            ' the deduction below.
            If rsTemp.Fields("BalAmt").Value = 0 Then
                TempDiff = DateDiff("d", BillDate, CDate(CurDate1))
            Else
                TempDiff = DateDiff("d", BillDate, CDate(ReportFilters.Item(3)))
            End If
            ' The day count in slot 8 is subtracted; for example, 29 days less 5 leaves 24 days
            ' charged.
            TempDiff = TempDiff - ReportFilters.Item(8)
            TempAmt = rsTemp.Fields("amnt").Value

            Total = 0

            ' An Annually rate is used as given, while any other rate period is treated as monthly
            ' and multiplied by 12; slot 6 is the divisor. For example, amnt 10000 over 24 days at
            ' 12 % annually with divisor 365 gives 10000*24*0.12/365 = 78.90. A 1 % monthly rate
            ' gives the same result.
            If ReportFilters.Item(5) = "Annually" Then

                Total = (TempAmt * TempDiff) * (((ReportFilters.Item(4)) / 100) / ReportFilters.Item(6))
            Else

                Total = (TempAmt * TempDiff) * ((((ReportFilters.Item(4)) * 12) / 100) / ReportFilters.Item(6))

            End If
            ' Only the eight displayed positions are reset for each bill, because the same array
            ' is reused for every row.
            ReDueValue(0) = ""
            ReDueValue(1) = ""
            ReDueValue(2) = ""
            ReDueValue(3) = ""
            ReDueValue(4) = ""
            ReDueValue(5) = ""
            ReDueValue(6) = ""
            ReDueValue(7) = ""
            ItemCount = 0
            ReDueValue(ItemCount) = rsTemp.Fields("refno").Value
            ItemCount = ItemCount + 1
            ReDueValue(ItemCount) = AppGlobals.MasterData.Vchtype2ShortName(rsTemp.Fields("vchtype").Value)
            ItemCount = ItemCount + 1
            If StockValuationReport.ReportOptions.Comp_CompanyDateType = StockValuationReport.DateFormatTag Then
                ReDueValue(ItemCount) = FormatCompanyDate(rsTemp.Fields("dated").Value)
            Else
                ReDueValue(ItemCount) = Format(rsTemp.Fields("dated").Value, "dd-MM-yyyy")
            End If

            ItemCount = ItemCount + 1

            If StockValuationReport.ReportOptions.Comp_CompanyDateType = StockValuationReport.DateFormatTag Then
                ReDueValue(ItemCount) = FormatCompanyDate(rsTemp.Fields("duedate").Value)
            Else
                ReDueValue(ItemCount) = Format(rsTemp.Fields("duedate").Value, "dd-MM-yyyy")
            End If


            ItemCount = ItemCount + 1
            ' The amount is shown as its absolute value with two decimals, since receivable amnt
            ' values are negative.
            If rsTemp.Fields("amnt").Value < 0 Then
                ReDueValue(ItemCount) = NumberToWords.FormatAmount(rsTemp.Fields("amnt").Value * -1, 2)
                ItemCount = ItemCount + 1
            Else
                ReDueValue(ItemCount) = NumberToWords.FormatAmount(rsTemp.Fields("amnt").Value, 2)
                ItemCount = ItemCount + 1
            End If
            ' Settled bills show their last adjustment date, and bills with any balance left show
            ' Uncleared.
            If rsTemp.Fields("BalAmt").Value = 0 Then
                ReDueValue(ItemCount) = CurDate1
                ItemCount = ItemCount + 1
            Else
                ReDueValue(ItemCount) = "Uncleared"
                ItemCount = ItemCount + 1

            End If

            ReDueValue(ItemCount) = TempDiff
            ItemCount = ItemCount + 1


            ' Receivable bills yield negative totals from their negative amnt, so the sign is
            ' dropped before rounding and display.
            If Total < 0 Then
                Total = Total * -1
            Else
                Total = Total
            End If
            ' Slot 10 picks the rounding: Not Reqd keeps the raw value and Automatic uses
            ' Math.Round, which rounds halves to even (78.5 gives 78). Always Upper uses Ceiling
            ' and Always Lower uses Floor. The cell uses the item price decimal setting, while the
            ' footer total is kept at two decimals. Any other value leaves the interest cell blank
            ' and adds nothing to the footer.
            If ReportFilters.Item(10) = "Not Reqd" Then
                ReDueValue(ItemCount) = NumberToWords.FormatAmount(Total, AppGlobals.InventorySettings.ItemPriceDecimal)
                ' A blank footer slot is seeded with 0 so that CDbl can parse it before the bill's
                ' interest is added.
                If Len(Trim(Throw_Total_Footer(ItemCount))) = 0 Then
                    Throw_Total_Footer(ItemCount) = 0
                End If
                Throw_Total_Footer(ItemCount) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(ItemCount)) + Total, 2)
                Interest = Interest + Total
            End If
            If ReportFilters.Item(10) = "Automatic" Then
                ReDueValue(ItemCount) = NumberToWords.FormatAmount(Round(Total), AppGlobals.InventorySettings.ItemPriceDecimal)
                If Len(Trim(Throw_Total_Footer(ItemCount))) = 0 Then
                    Throw_Total_Footer(ItemCount) = 0
                End If
                Throw_Total_Footer(ItemCount) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(ItemCount)) + Round(Total), 2)
                Interest = Interest + Round(Total)
            End If
            If ReportFilters.Item(10) = "Always Upper" Then
                ReDueValue(ItemCount) = NumberToWords.FormatAmount(Ceiling(Total), AppGlobals.InventorySettings.ItemPriceDecimal)
                If Len(Trim(Throw_Total_Footer(ItemCount))) = 0 Then
                    Throw_Total_Footer(ItemCount) = 0
                End If
                Throw_Total_Footer(ItemCount) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(ItemCount)) + CDbl(Ceiling(Total)), 2)
                Interest = Interest + CDbl(Ceiling(Total))
            End If
            If ReportFilters.Item(10) = "Always Lower" Then
                ReDueValue(ItemCount) = NumberToWords.FormatAmount(Floor(Total), AppGlobals.InventorySettings.ItemPriceDecimal)
                If Len(Trim(Throw_Total_Footer(ItemCount))) = 0 Then
                    Throw_Total_Footer(ItemCount) = 0
                End If
                Throw_Total_Footer(ItemCount) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(ItemCount)) + CDbl(Floor(Total)), 2)
                Interest = Interest + CDbl(Floor(Total))
            End If
            ItemCount = ItemCount + 1
            ' The ListViewItem is built from the whole array, so the first element becomes the
            ' item text (Ref. No.) and the following ones become subitems in column order.
            Dim Eitem As New ListViewItem(ReDueValue)
            MastList.Items.Add(Eitem)
            rsTemp.MoveNext()

        End While
        ' These completion flags match the early-exit path. This method never sets reportAbort
        ' back to False, so while it stays True the loop above stops at its first bill on a later
        ' call.
        StockValuationReport.ReportOptions.tmpentercnt = True
        StockValuationReport.ReportOptions.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub

End Class
