' Builds an income-tax depreciation chart in a ListView, one row per master1 account under parent
' group 104, and totals its money columns into the caller's footer array. For each account it sums
' that account's tran2 vouchers in the chosen date range into sales and first- or second-half
' additions. It then derives balance, depreciation and written-down value from the account's
' opening balance and two percentage rates. Progress, abort and reload state are shared with the
' caller through ReportOptions, the progress bar and the ReportReload flag, which the method sets
' so that a later call with the refresh box checked only closes the run instead of rebuilding it.
Imports System.Math
Imports System.Data.OleDb
Imports ADODB
Partial Public Class AccRepModule
    Public Sub loadDepreciationReport2(ByRef LableHading As Label, ByVal PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' When refresh is checked and a report is already loaded, nothing is rebuilt: the same
        ' end-of-run flags as a finished build are set and the bar is hidden.
        If RefreshReport.Checked And ReportReload = True Then
            ReportOptions.tmpentercnt = True
            ReportOptions.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else
            ' Set before building, so the next call with refresh checked takes the short branch
            ' above.
            ReportReload = True
            Dim col_name() As String
            Dim singleitem, b, k, tmpdep, wdv As Double
            Dim cnt As Integer
            Dim ItmLst As ListViewItem
            Dim SqlStr As String
            Dim rs As ADODB.Recordset
            Dim RsVouchers As ADODB.Recordset
            Dim openingamt As Double
            Dim YearCnt As Integer
            Dim gorder2 As Date
            ' These accumulators are Double, so each sum keeps its fraction.
            Dim totaddbefore180, totaddafter180 As Double

            LableHading.Text = "Depreciation Chart as per IT Act"

            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()

            ClearLabels(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

            MastList.Columns.Add("Srno.", 70, HorizontalAlignment.Left)
            MastList.Columns.Add("Fixed Assets", 150, HorizontalAlignment.Left)
            MastList.Columns.Add("Op. Balance", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Addition 1st Half", 200, HorizontalAlignment.Right)
            MastList.Columns.Add("Addition 2nd Half", 200, HorizontalAlignment.Right)
            MastList.Columns.Add("Sales", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Balance", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Dep. %", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Dep.Amount", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Written Down Value", 120, HorizontalAlignment.Right)

            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True

            ' ReportFilters is read by position: items 1 and 2 are the from and to dates, item 3
            ' the depreciation account name and item 4 the rounding mode.
            Lbl_Header4.Text = "Depreciation A/C : " & ReportFilters.Item(3)
            If ReportOptions.Comp_CompanyDateType = DateFormatTag Then
                Lbl_Header5.Text = "From : " & dtos(ReportFilters.Item(1)) & " To : " & dtos(ReportFilters.Item(2))
            Else
                Lbl_Header5.Text = "From : " & Format(CDate(ReportFilters.Item(1)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters.Item(2)), "dd-MM-yyyy")
            End If

            ' Only slots 0 to 9 are cleared and filled, one for each of the ten columns added
            ' above.
            ReDim col_name(20)
            ' v12 is read as the opening balance and is negated wherever it is shown or totalled;
            ' v26 and v27 are the percentage rates used for b and k below.
            SqlStr = "select code,name,v12 as opb,v26,v27 from master1 where parentGrp=104 "
            rs = New ADODB.Recordset
            rs = AppGlobals.QueryExecutor.RunSqlQueryReturn(SqlStr, 1)

            ' ProgressCounter drives the bar as a percentage of the account count.
            ProgressCounter = 1
            Dim FixedAssets As Integer = 0
            cnt = 1

            YearCnt = 0

            totaddbefore180 = 0
            totaddafter180 = 0

            ' gorder2 is the point from which each voucher's day count is measured below.
            gorder2 = Format(CDate(stod("")), "dd-MM-yyyy")
            Do Until rs.EOF
                ' Checked once per account, so an abort takes effect between rows; leaving here
                ' skips the end-of-run flags and keeps the bar visible. Because a finished run
                ' leaves reportAbort True, it must be cleared before this branch runs, or no rows
                ' are built.
                If ReportOptions.reportAbort = True Then
                    Exit Sub
                End If
                ' For example, the 3rd of 12 accounts shows 25 percent.
                PrgressBar.Value = ((ProgressCounter / (rs.RecordCount) * 100))
                ProgressCounter = ProgressCounter + 1

                ' The per-account sums are reset so that no amount carries over from one account
                ' to the next.
                totaddbefore180 = 0
                totaddafter180 = 0
                singleitem = 0
                col_name(0) = ""
                col_name(1) = ""
                col_name(2) = ""
                col_name(3) = ""
                col_name(4) = ""
                col_name(5) = ""
                col_name(6) = ""
                col_name(7) = ""
                col_name(8) = ""
                col_name(9) = ""
                ' Vouchers are limited to this account and the inclusive date range, and are read
                ' in date order.
                SqlStr = "select dated,vchcode,VchType,mastercode1,v8 as opb from tran2"
                SqlStr = SqlStr & " where mastercode1=" & rs.Fields("code").Value & " "
                SqlStr = SqlStr & " and dated >= " & _
                    SqlFormatter.FormatDateLiteral(CDate(ReportFilters.Item(1)), 0, False) & _
                    " and dated <= " & _
                    SqlFormatter.FormatDateLiteral(CDate(ReportFilters.Item(2)), 0, False) & _
                    " "
                SqlStr = SqlStr & " order by dated,vchcode,VchType"
                RsVouchers = New ADODB.Recordset
                RsVouchers = AppGlobals.QueryExecutor.RunSqlQueryReturn(SqlStr, 1)

                Do Until RsVouchers.EOF
                    ' Counts the days from gorder2 to the voucher date. A voucher up to day 180 is
                    ' a first-half addition, so day 180 falls in the first half and day 181 in the
                    ' second.
                    YearCnt = DateDiff(DateInterval.Day, gorder2, CDate(RsVouchers.Fields("dated").Value))

                    ' Each type-9 voucher adds to the sales amount and is no addition.
                    If RsVouchers.Fields("VchType").Value = 9 Then
                        singleitem = singleitem + RsVouchers.Fields("opb").Value
                    ElseIf YearCnt <= 180 Then
                        totaddbefore180 = totaddbefore180 + RsVouchers.Fields("opb").Value
                    Else
                        totaddafter180 = totaddafter180 + RsVouchers.Fields("opb").Value
                    End If

                    RsVouchers.MoveNext()
                Loop


                openingamt = 0
                tmpdep = 0
                wdv = 0
                FixedAssets = 0

                col_name(0) = cnt
                cnt = cnt + 1
                col_name(1) = rs.Fields("Name").Value
                col_name(2) = NumberToWords.FormatAmount(rs.Fields("opb").Value * -1, 2)
                ' Each footer slot holds a formatted running total. A blank slot is seeded with 0,
                ' then the row's value is added and the sum is reformatted to two decimals.
                If Len(Trim(Throw_Total_Footer(2))) = 0 Then Throw_Total_Footer(2) = 0
                Throw_Total_Footer(2) = NumberToWords.FormatAmount((Throw_Total_Footer(2) + CDbl(rs.Fields("opb").Value * -1)), 2)
                col_name(3) = NumberToWords.FormatAmount(totaddbefore180 * -1, 2)
                If Len(Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0
                Throw_Total_Footer(3) = NumberToWords.FormatAmount((Throw_Total_Footer(3) + (totaddbefore180 * -1)), 2)
                col_name(4) = NumberToWords.FormatAmount(totaddafter180 * -1, 2)
                If Len(Trim(Throw_Total_Footer(4))) = 0 Then Throw_Total_Footer(4) = 0
                Throw_Total_Footer(4) = NumberToWords.FormatAmount((Throw_Total_Footer(4) + (totaddafter180 * -1)), 2)
                col_name(5) = NumberToWords.FormatAmount(singleitem, 2)
                If Len(Trim(Throw_Total_Footer(5))) = 0 Then Throw_Total_Footer(5) = 0
                Throw_Total_Footer(5) = NumberToWords.FormatAmount((Throw_Total_Footer(5) + singleitem), 2)
                ' Balance is the opening balance plus both additions, each negated like its
                ' column, less sales, which are not negated.
                tmpdep = ((rs.Fields("opb").Value * -1) + (totaddbefore180 * -1) + (totaddafter180 * -1) - singleitem)
                col_name(6) = NumberToWords.FormatAmount(tmpdep, 2)
                If Len(Trim(Throw_Total_Footer(6))) = 0 Then Throw_Total_Footer(6) = 0
                Throw_Total_Footer(6) = NumberToWords.FormatAmount((Throw_Total_Footer(6) + tmpdep), 2)
                ' The rate column gets no footer total.
                col_name(7) = NumberToWords.FormatAmount(rs.Fields("v26").Value, 2) & " %"

                ' b applies rate v26 to the opening balance plus first-half additions, less sales.
                ' For example, opb -1000, a first-half total of -200, sales of 50 and v26 of 15
                ' give (1000 + 200 - 50) * 0.15 = 172.5.
                b = (((((rs.Fields("opb").Value * -1) + (totaddbefore180 * -1)) - singleitem) * (rs.Fields("v26").Value / 100)))

                ' Rate v27 applies to second-half additions, the sales being taken off above,
                ' e.g. 100 at 7.5% gives 7.5, so b + k = 180.
                k = (((totaddafter180 * -1) * rs.Fields("v27").Value) / 100)

                ' The rounding mode changes only the Dep.Amount cell and its total. Math.Round
                ' rounds halves to even, so 172.5 shows 172 under Automatic, 173 under Always
                ' Upper and 172 under Always Lower. Any other mode leaves the cell blank and the
                ' total unchanged.
                If ReportFilters.Item(4) = "Not Reqd" Then
                    col_name(8) = NumberToWords.FormatAmount(b + k, AppGlobals.InventorySettings.ItemPriceDecimal)
                    If Len(Trim(Throw_Total_Footer(8))) = 0 Then Throw_Total_Footer(8) = 0
                    Throw_Total_Footer(8) = NumberToWords.FormatAmount((Throw_Total_Footer(8) + (b + k)), 2)
                ElseIf ReportFilters.Item(4) = "Automatic" Then
                    col_name(8) = NumberToWords.FormatAmount(Round(b + k), AppGlobals.InventorySettings.ItemPriceDecimal)
                    If Len(Trim(Throw_Total_Footer(8))) = 0 Then Throw_Total_Footer(8) = 0
                    Throw_Total_Footer(8) = NumberToWords.FormatAmount((Throw_Total_Footer(8) + Round(b + k)), 2)
                ElseIf ReportFilters.Item(4) = "Always Upper" Then
                    col_name(8) = NumberToWords.FormatAmount(Ceiling(b + k), AppGlobals.InventorySettings.ItemPriceDecimal)
                    If Len(Trim(Throw_Total_Footer(8))) = 0 Then Throw_Total_Footer(8) = 0
                    Throw_Total_Footer(8) = NumberToWords.FormatAmount((Throw_Total_Footer(8) + Ceiling(b + k)), 2)
                ElseIf ReportFilters.Item(4) = "Always Lower" Then
                    col_name(8) = NumberToWords.FormatAmount(Floor(b + k), AppGlobals.InventorySettings.ItemPriceDecimal)
                    If Len(Trim(Throw_Total_Footer(8))) = 0 Then Throw_Total_Footer(8) = 0
                    Throw_Total_Footer(8) = NumberToWords.FormatAmount((Throw_Total_Footer(8) + Floor(b + k)), 2)
                End If

                ' Written-down value uses the unrounded b + k whatever the rounding mode; for
                ' example, a balance of 1250 less 180 gives 1070.
                wdv = ((tmpdep)) - (b + k)
                col_name(9) = NumberToWords.FormatAmount(wdv, 2)
                If Len(Trim(Throw_Total_Footer(9))) = 0 Then Throw_Total_Footer(9) = 0
                Throw_Total_Footer(9) = NumberToWords.FormatAmount((Throw_Total_Footer(9) + wdv), 2)


                ItmLst = New ListViewItem(col_name)
                ' The tag is a semicolon-separated string that carries the account name and the
                ' date range; its other fields are fixed values.
                ItmLst.Tag = "OpenOptionalBox;" & "ONE;" & ";" & rs.Fields("Name").Value & ";" & ReportFilters.Item(1) & ";" & ReportFilters.Item(2) & ";" & "Name" & ";" & "Full Voucher Details" & ";" & "Y" & ";" & "Y" & ";" & "Y" & ";" & "Y" & ";" & "Y" & ";" & "Y" & ";" & "Y" & ";" & "Y" & ";" & "Y" & ";" & "All Entries" & ";"
                MastList.Items.Add(ItmLst)
                rs.MoveNext()
            Loop
            ' Marks the run as finished; the short refresh branch at the top sets the same flags.
            ReportOptions.tmpentercnt = True
            ReportOptions.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        End If
    End Sub
End Class
