' Builds a fixed-asset depreciation chart in a ListView, with one row per asset master and a
' running total per column. An outer query picks the asset records from master1 for the groups
' returned by GroupShowReportF4(104). For each asset, a second query reads its tran2 entries in
' the filter period, one per voucher. Those entries are split into first-half additions,
' second-half additions and disposals, which give the balance, the depreciation and the
' written-down value. Totals are kept as formatted strings in Throw_Total_Footer, with each index
' matching a column. The shared flags reportAbort and tmpentercnt and the ByRef ReportReload
' decide whether a call builds the report or only stops the current one.
Imports System.Data.OleDb
Partial Public Class AccRepModule

    Public Sub loadDepreciationReport_16052024(ByRef LableHading As Label, ByVal PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' When the refresh box is checked and a report has already been loaded, the call only sets
        ' the abort flag and hides the progress bar. Otherwise it builds the report and sets
        ' ReportReload to True, which the caller sees because it is ByRef.
        If RefreshReport.Checked = True And ReportReload = True Then
            tmpentercnt = True : reportAbort = True : PrgressBar.Visible = False : Application.DoEvents()
        Else
            ReportReload = True
            LableHading.Text = "Depreciation Chart as per IT Act"

            MastList.Items.Clear() : MastList.Columns.Clear()
            MastList.Refresh()

            AssignFooterValues(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            MastList.Columns.Add("Srno.", 70, HorizontalAlignment.Left)
            MastList.Columns.Add("Fixed Assets", 150, HorizontalAlignment.Left)
            MastList.Columns.Add("Op. Balance", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Addition 1st Half", 140, HorizontalAlignment.Right)
            MastList.Columns.Add("Addition 2nd Half", 140, HorizontalAlignment.Right)
            MastList.Columns.Add("Sold/Removed", 130, HorizontalAlignment.Right)
            MastList.Columns.Add("Balance", 90, HorizontalAlignment.Right)
            MastList.Columns.Add("Dep. %", 90, HorizontalAlignment.Right)
            MastList.Columns.Add("Dep. Amount", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Dep. Charged", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Written Down Value", 120, HorizontalAlignment.Right)

            MastList.View = View.Details : MastList.GridLines = True : MastList.FullRowSelect = True

            ' ReportFilters holds the start date at index 1, the end date at 2, the account
            ' caption at 3 and the rounding mode at 4.
            Lbl_Header4.Text = "Depreciation A/C : " & ReportFilters(3)
            If Comp_CompanyDateType = DateFormatTag Then
                Lbl_Header5.Text = "From : " & GetSsaDate(ReportFilters(1)) & " To : " & GetSsaDate(ReportFilters(2))
            Else
                Lbl_Header5.Text = "From : " & Format(CDate(ReportFilters(1)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(2)), "dd-MM-yyyy")
            End If

            Dim ListContent(20) As String
            ' "-1" is appended as the last item of the IN list after the group string.
            Dim SQLqueryString As String = "select code,name,v12 as opb,v26,v27 from master1 where parentGrp in (" & GroupShowReportF4(104) & "-1) and mastertype=2 order by name "
            Dim RS As ADODB.Recordset
            RS = New ADODB.Recordset
            RS = QueryExecutor.RunSqlQueryReturn(SQLqueryString, 1)
            ' The progress value is counter / RecordCount * 100, so with 4 assets the bar goes 25,
            ' 50, 75, 100.
            ProgressCounter = 1
            ' In VB.NET all three names before "As Double" are Double. Each half-year addition
            ' therefore keeps its fractional part as it is accumulated, and so does
            ' TotalItemFVal.
            Dim listSRNO As Integer = 1, DateDiffValue As Integer = 0, ReducingAmount, fa1, fa2 As Double, fa3, fa4 As Double
            Dim FaClosingBalance As Double = 0, FaOpeningBalance As Double, VReportStartDate As Date, TotalItemFVal As Double = 0

            ' The half-year split counts days from this start date, not from the filter start date
            ' in ReportFilters(1).
            VReportStartDate = Format(CDate(GetStartDate_old("")), "dd-MM-yyyy")
            While Not RS.EOF
                ' The abort is checked once per asset. Exiting here leaves the rows added so far
                ' in the list and the progress bar visible.
                If reportAbort = True Then Exit Sub

                PrgressBar.Value = (ProgressCounter / RS.RecordCount) * 100
                ProgressCounter = ProgressCounter + 1

                fa1 = 0 : fa2 = 0 : FaOpeningBalance = 0 : TotalItemFVal = 0 : ReducingAmount = 0
                ListContent(0) = "" : ListContent(1) = "" : ListContent(2) = "" : ListContent(3) = "" : ListContent(4) = "" : ListContent(5) = "" : ListContent(6) = "" : ListContent(7) = "" : ListContent(8) = "" : ListContent(9) = ""
                'v8 is opening balance
                SQLqueryString = "select dated,vchcode,VchType,mastercode1,(select amount from tran1 as m where m.vchcode=tran2.vchcode) as totalVal, "
                SQLqueryString = SQLqueryString & " sum(v8) as opb from tran2 where mastercode1=" & RS.Fields.Item("code").Value & " "
                SQLqueryString = SQLqueryString & " and dated >= " & FormatDateLiteral(CDate(ReportFilters(1)), 0, False) & " and dated <= " & FormatDateLiteral(CDate(ReportFilters(2)), 0, False) & ""
                SQLqueryString = SQLqueryString & " group by dated,vchcode,VchType,mastercode1 order by dated,vchcode,VchType"
                Dim RS_2 As ADODB.Recordset
                RS_2 = New ADODB.Recordset
                RS_2 = QueryExecutor.RunSqlQueryReturn(SQLqueryString, 1)

                'This 'While' loop is used to find the Addition in two parts(1ST Half and 2nd Half) from report start date and provided fixed Accounts (present in Master1)
                While Not RS_2.EOF
                    DateDiffValue = DateDiff(DateInterval.Day, VReportStartDate, CDate(RS_2.Fields.Item("dated").Value))
                    ' Every voucher amount is added whatever its sign. This sum becomes the Dep.
                    ' Charged column.
                    TotalItemFVal = TotalItemFVal + RS_2.Fields.Item("totalVal").Value 'FIXED ASSETS USED TO FIND THE DEPRECIATION CHARGED

                    ' A debit, stored as -5000, adds 5000 to the half-year total, while a credit of
                    ' 5000 adds 5000 to the sold/removed amount.
                    If RS_2.Fields.Item("opb").Value < 0 Then '<0 is addition, >0 is sold/removed
                        FaOpeningBalance = RS_2.Fields.Item("opb").Value * -1
                    Else
                        ' A net of exactly zero also lands here and adds nothing to either side.
                        FaOpeningBalance = 0
                        ReducingAmount = ReducingAmount + RS_2.Fields.Item("opb").Value
                    End If
                    'up to 180 days added in 1st half and >180 added in 2nd half
                    If (DateDiffValue) <= 180 Then
                        fa1 = fa1 + FaOpeningBalance
                        fa2 = fa2 + 0
                    Else
                        fa1 = fa1 + 0
                        fa2 = fa2 + FaOpeningBalance
                    End If
                    RS_2.MoveNext()
                End While

                fa4 = 0 : fa3 = 0
                DateDiffValue = DateDiff(DateInterval.Day, VReportStartDate, CDate(ReportFilters(2)))

                ListContent(0) = listSRNO
                listSRNO = listSRNO + 1

                ListContent(1) = RS.Fields.Item("Name").Value

                ' The master's opening value is negated, so a stored -100000 shows as 100000.
                ListContent(2) = FormatAmount(RS.Fields.Item("opb").Value * -1, 2)
                ' An empty footer slot is set to 0 first. The total is then stored as formatted
                ' text and converted back when the next Double is added to it.
                If Len(Trim(Throw_Total_Footer(2))) = 0 Then Throw_Total_Footer(2) = 0
                Throw_Total_Footer(2) = FormatAmount(Throw_Total_Footer(2) + CDbl(RS.Fields.Item("opb").Value * -1), 2)

                ListContent(3) = FormatAmount(fa1, 2)
                If Len(Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0
                Throw_Total_Footer(3) = FormatAmount(Throw_Total_Footer(3) + fa1, 2)

                ListContent(4) = FormatAmount(fa2, 2)
                If Len(Trim(Throw_Total_Footer(4))) = 0 Then Throw_Total_Footer(4) = 0
                Throw_Total_Footer(4) = FormatAmount(Throw_Total_Footer(4) + fa2, 2)

                ListContent(5) = FormatAmount(ReducingAmount, 2)
                If Len(Trim(Throw_Total_Footer(5))) = 0 Then Throw_Total_Footer(5) = 0
                Throw_Total_Footer(5) = FormatAmount(Throw_Total_Footer(5) + ReducingAmount, 2)

                ' This is the balance before depreciation. With opb 100000, fa1 20000, fa2 10000
                ' and sales 5000, it gives 125000.
                fa3 = (RS.Fields.Item("opb").Value * -1) + fa1 + fa2 - ReducingAmount

                ListContent(6) = FormatAmount(fa3, 2)
                If Len(Trim(Throw_Total_Footer(6))) = 0 Then Throw_Total_Footer(6) = 0
                Throw_Total_Footer(6) = FormatAmount(Throw_Total_Footer(6) + fa3, 2)

                ListContent(7) = FormatAmount(RS.Fields.Item("v26").Value, 2) & " %"
                ' All four modes use the same formula and differ only in rounding. With any other
                ' mode value, fa4 stays 0 and the Dep. Amount cell stays empty, so the
                ' written-down value equals the balance.
                If ReportFilters(4) = "Not Reqd" Then
                    ' Opening balance plus first-half additions, less sales, take the v26 rate, and
                    ' second-half additions take v27. With opb 100000, fa1 20000, fa2 10000, v26 15 and v27
                    ' 7.5, the result is 18000 + 750 = 18750.
                    fa4 = (((RS.Fields.Item("opb").Value * -1) + fa1 - ReducingAmount) * (RS.Fields.Item("v26").Value / 100)) + (((fa2) * RS.Fields.Item("v27").Value) / 100)
                    ' The row cell uses InventorySettings.ItemPriceDecimal decimals, while the
                    ' footer total always uses 2.
                    ListContent(8) = FormatAmount(fa4, InventorySettings.ItemPriceDecimal)
                    If Len(Trim(Throw_Total_Footer(8))) = 0 Then Throw_Total_Footer(8) = 0
                    Throw_Total_Footer(8) = FormatAmount(Throw_Total_Footer(8) + fa4, 2)
                ElseIf ReportFilters(4) = "Automatic" Then

                    fa4 = (((RS.Fields.Item("opb").Value * -1) + fa1 - ReducingAmount) * (RS.Fields.Item("v26").Value / 100)) + (((fa2) * RS.Fields.Item("v27").Value) / 100)
                    ' Math.Round uses its default midpoint rule, which rounds to the even number,
                    ' so 18750.5 becomes 18750 and 18751.5 becomes 18752.
                    ListContent(8) = FormatAmount(Math.Round(fa4), InventorySettings.ItemPriceDecimal)
                    If Len(Trim(Throw_Total_Footer(8))) = 0 Then Throw_Total_Footer(8) = 0
                    Throw_Total_Footer(8) = FormatAmount(Throw_Total_Footer(8) + Math.Round(fa4), 2)
                ElseIf ReportFilters(4) = "Always Upper" Then
                    fa4 = (((RS.Fields.Item("opb").Value * -1) + fa1 - ReducingAmount) * (RS.Fields.Item("v26").Value / 100)) + (((fa2) * RS.Fields.Item("v27").Value) / 100)
                    ' Ceiling and Floor round toward larger and smaller values, so a fraction such
                    ' as 18750.2 becomes 18751 here and 18750 under Always Lower.
                    ListContent(8) = FormatAmount(Math.Ceiling(fa4), InventorySettings.ItemPriceDecimal)
                    If Len(Trim(Throw_Total_Footer(8))) = 0 Then Throw_Total_Footer(8) = 0
                    Throw_Total_Footer(8) = FormatAmount(Throw_Total_Footer(8) + Math.Ceiling(fa4), 2)
                ElseIf ReportFilters(4) = "Always Lower" Then
                    fa4 = (((RS.Fields.Item("opb").Value * -1) + fa1 - ReducingAmount) * (RS.Fields.Item("v26").Value / 100)) + (((fa2) * RS.Fields.Item("v27").Value) / 100)
                    ListContent(8) = FormatAmount(Math.Floor(fa4), InventorySettings.ItemPriceDecimal)
                    If Len(Trim(Throw_Total_Footer(8))) = 0 Then Throw_Total_Footer(8) = 0
                    Throw_Total_Footer(8) = FormatAmount(Throw_Total_Footer(8) + Math.Floor(fa4), 2)
                End If

                ListContent(9) = FormatAmount(TotalItemFVal, 2)
                If Len(Trim(Throw_Total_Footer(9))) = 0 Then Throw_Total_Footer(9) = 0
                Throw_Total_Footer(9) = FormatAmount(Throw_Total_Footer(9) + TotalItemFVal, 2)

                FaClosingBalance = fa3 - fa4
                ListContent(10) = FormatAmount(FaClosingBalance, 2)
                If Len(Trim(Throw_Total_Footer(10))) = 0 Then Throw_Total_Footer(10) = 0
                Throw_Total_Footer(10) = FormatAmount(Throw_Total_Footer(10) + FaClosingBalance, 2)

                Dim ReportList As New ListViewItem(ListContent)
                ' Tag holds a semicolon-separated record. The asset name is the fourth field and
                ' the filter start and end dates are the fifth and sixth, followed by fixed option
                ' values, so any code reading this Tag depends on these positions.
                ReportList.Tag = "OpenOptionalBox" & ";" & "ONE" & ";" & ";" & RS.Fields.Item("Name").Value & ";" _
                & ReportFilters(1) & ";" & ReportFilters(2) & ";" & "Name" & ";" & "Full Voucher Details" & ";" & "Y" & ";" & "Y" & ";" & "Y" _
                & ";" & "Y" & ";" & "Y" & ";" & "Y" & ";" & "Y" & ";" & "Y" & ";" & "Y" & ";" _
                & "All Entries" & ";"

                MastList.Items.Add(ReportList)
                RS.MoveNext()
            End While
            tmpentercnt = True : reportAbort = True : PrgressBar.Visible = False : Application.DoEvents()
        End If

    End Sub
End Class
