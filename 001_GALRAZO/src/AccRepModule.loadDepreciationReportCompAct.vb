' Fills a ListView with one depreciation row for each master1 record whose parentGrp is 104, along
' with running footer totals. For each asset, it first sums v151 from the asset's tran2 rows dated
' within the filter range. It then works out remaining-life and days-used figures by comparing the
' T93 date with the opening date. From these it computes the rate, the depreciation amount and the
' net block. Totals build up in Throw_Total_Footer at indexes 3, 4, 5, 10 and 11. The caller stops
' the work through ReportOptions.reportAbort, and ReportReload makes a later refresh call return
' without rebuilding the list.
Partial Public Class AccRepModule
    Public Sub loadDepreciationReportCompAct(ByRef LableHading As System.Windows.Forms.Label, ByVal PrgressBar As System.Windows.Forms.ProgressBar, ByRef MastList As System.Windows.Forms.ListView, _
                                                    ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As System.Windows.Forms.Label, ByRef Lbl_Header3 As System.Windows.Forms.Label, ByRef Lbl_Header4 As System.Windows.Forms.Label, ByRef Lbl_Header5 As System.Windows.Forms.Label, _
                                                    ByRef Lbl_Footer1 As System.Windows.Forms.Label, ByRef Lbl_Footer2 As System.Windows.Forms.Label, ByRef Lbl_Footer3 As System.Windows.Forms.Label, ByRef Lbl_Footer4 As System.Windows.Forms.Label, ByRef SelectedMaster() As String, ByRef RefreshReport As System.Windows.Forms.CheckBox, ByRef ReportReload As Boolean)
        Dim rstpk As ADODB.Recordset
        Dim sSql As String
        Dim months As Integer
        Dim prvpos, curpos As Integer
        Dim itmx As ListViewItem
        Dim Ope_Date As Date
        Dim Days As Double
        Dim totalQty, monCount As Integer
        Dim totalAmount As Double
        Dim AccRST As ADODB.Recordset
        Dim j, TDSAmount As Double
        Dim Value_Opb, Value_Addition, Days_used, Balance_Life As Double
        Dim tmpAmount As Double
        ' When the refresh box is checked and a load has already run, the call only marks the
        ' report finished and returns. Otherwise it sets ReportReload, so the next such call takes
        ' this early-exit path.
        If RefreshReport.Checked = True And ReportReload = True Then
            ReportOptions.tmpentercnt = True
            ReportOptions.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            Exit Sub
        Else
            ReportReload = True
        End If
        LableHading.Text = "Depreciation Chart as per Company Act"
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()
        ReportLableUpdate(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        ' The twelve columns are added in the same order as strArr indexes 0 to 11, which are
        ' filled for each row.
        MastList.Columns.Add("Assets", 150, HorizontalAlignment.Left)
        MastList.Columns.Add("Classification", 150, HorizontalAlignment.Left)
        MastList.Columns.Add("Date of Purchase of New/Existing Asset", 150, HorizontalAlignment.Left)
        MastList.Columns.Add("Original Cost", 100, HorizontalAlignment.Right)
        MastList.Columns.Add("WDV as on ", 100, HorizontalAlignment.Right)
        MastList.Columns.Add("Addition/New Purchase", 100, HorizontalAlignment.Right)
        MastList.Columns.Add("Estimated useful life as per schedule II", 150, HorizontalAlignment.Right)
        MastList.Columns.Add("Balance days of Assets per Remaining life as", 150, HorizontalAlignment.Right)
        MastList.Columns.Add("Days used in year", 100, HorizontalAlignment.Right)
        MastList.Columns.Add("Rate of Dep.", 100, HorizontalAlignment.Right)
        MastList.Columns.Add("Dep. Amount", 120, HorizontalAlignment.Right)
        MastList.Columns.Add("Net Block", 120, HorizontalAlignment.Right)
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True

        ' ReportFilters is zero-based. Index 3 holds the depreciation account, and indexes 1 and 2
        ' hold the from and to dates that also bound the tran2 query.
        Lbl_Header4.Text = "Depreciation A/C : " & ReportFilters(4 - 1)
        If ReportOptions.Comp_CompanyDateType = DateFormatTag Then
            Lbl_Header5.Text = "From : " & ConvDateEngtoDES(ReportFilters(2 - 1)) & " To : " & ConvDateEngtoDES(ReportFilters(3 - 1))
        Else
            Lbl_Header5.Text = "From : " & Format(CDate(ReportFilters(2 - 1)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(3 - 1)), "dd-MM-yyyy")
        End If

        ' Only slots 0 to 11 are ever assigned. Slots 12 to 20 stay Nothing, but ListViewItem
        ' still receives them.
        Dim strArr(20) As String
        '---------Toprint----------
        LoadSettings_Header_SplitWidth("DepreciationReportCompAct", MastList) 'This Line of Code should be After return of No of Levels
        '---------Toprint----------
        sSql = "select code,name,v12 as opb,v26,v27,v28,v69,v68,v70,t93,t94 from master1 where parentGrp=104 "
        rstpk = New ADODB.Recordset
        rstpk = QueryExecutor.RunSqlQueryReturn(sSql, 1)
        ProgressCounter = 1
        prvpos = 0 : curpos = 1
        months = 0
        totalQty = 0
        monCount = 0
        ' All day counts on T93 are measured against this opening date.
        Ope_Date = Format(CDate(fn_FindOpeningDate), "dd-MM-yyyy")
        Do While Not rstpk.EOF
            ' An abort returns at once and keeps the rows already added.
            If ReportOptions.reportAbort = True Then Exit Sub
            ' The counter starts at 1 and is read before it is incremented. With 4 records, the
            ' bar shows 25, 50, 75 and then 100.
            PrgressBar.Value = CInt((ProgressCounter / rstpk.RecordCount) * 100)
            ProgressCounter = ProgressCounter + 1
            totalQty = 0
            monCount = 0
            TDSAmount = 0
            ' Only slots 0 to 9 are cleared here. Slots 10 and 11 are overwritten for every row
            ' further down.
            strArr(0) = ""
            strArr(1) = ""
            strArr(2) = ""
            strArr(3) = ""
            strArr(4) = ""
            strArr(5) = ""
            strArr(6) = ""
            strArr(7) = ""
            strArr(8) = ""
            strArr(9) = ""

            sSql = "select dated,vchcode,VchType,mastercode1,v8 as opb,v151 from tran2"
            sSql = sSql & " where mastercode1=" & rstpk.Fields("code").Value & "  "
            sSql = sSql & " and dated >= " & FormatDateLiteral(CDate(ReportFilters(2 - 1)), 0, False) & " and dated <= " & FormatDateLiteral(CDate(ReportFilters(3 - 1)), 0, False) & ""
            sSql = sSql & " order by dated,vchcode,VchType"
            AccRST = New ADODB.Recordset
            AccRST = QueryExecutor.RunSqlQueryReturn(sSql, 1)
            Do Until AccRST.EOF
                ' TDSAmount is the asset's total additions in the range. It appears in the
                ' Addition column and is added to the cost in the rate and depreciation formulas.
                TDSAmount = TDSAmount + AccRST.Fields("v151").Value
                AccRST.MoveNext()
            Loop
            Value_Opb = 0
            Days_used = 0
            Balance_Life = 0
            Days = 0
            totalAmount = 0
            tmpAmount = 0
            Value_Addition = 0
            j = 0
            prvpos = 0
            ' When T93 is empty, Value_Opb, Days_used and Balance_Life all stay 0.
            If Len(rstpk.Fields("T93").Value) <> 0 Then
                ' Remaining life in days is v70 times 365, less the days from T93 to the opening
                ' date when T93 is earlier. For example, with v70 = 5 and T93 400 days before
                ' opening, this gives 1825 - 400 = 1425.
                If rstpk.Fields("T93").Value < Ope_Date Then
                    Value_Opb = (rstpk.Fields("v70").Value * 365) - (DateDiff(DateInterval.Day, CDate(rstpk.Fields("T93").Value), Ope_Date))
                Else
                    Value_Opb = (rstpk.Fields("v70").Value * 365)
                End If
                ' Days_used is the number of days from T93 to opening, capped at 365. If T93 falls
                ' after the opening date, the count is negative.
                If DateDiff(DateInterval.Day, CDate(rstpk.Fields("T93").Value), Ope_Date) > 365 Then
                    Days_used = 365
                Else
                    Days_used = DateDiff(DateInterval.Day, CDate(rstpk.Fields("T93").Value), Ope_Date)
                End If
                ' Balance_Life takes the smaller of Days_used and the remaining life. The inner
                ' branch repeats the cap above. In the example, 400 elapsed days are capped to
                ' 365, which is below 1425, so Balance_Life = 365.
                If Days_used < Value_Opb Then
                    If DateDiff(DateInterval.Day, CDate(rstpk.Fields("T93").Value), Ope_Date) > 365 Then
                        Days_used = 365
                    Else
                        Days_used = DateDiff(DateInterval.Day, CDate(rstpk.Fields("T93").Value), Ope_Date)
                    End If
                    Balance_Life = Days_used
                Else
                    Balance_Life = Value_Opb

                End If

            End If

            strArr(0) = rstpk.Fields("Name").Value
            strArr(1) = rstpk.Fields("T94").Value
            strArr(2) = rstpk.Fields("T93").Value
            strArr(3) = FormatAmount(rstpk.Fields("v69").Value, 2)
            ' Each footer total is stored as a string. A blank one is set to 0 first, so the
            ' addition that follows has a number to start from.
            If Len(Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0
            Throw_Total_Footer(3) = FormatAmount(Throw_Total_Footer(3) + CDbl(rstpk.Fields("v69").Value), 2)
            strArr(4) = FormatAmount(rstpk.Fields("v28").Value, 2)
            If Len(Trim(Throw_Total_Footer(4))) = 0 Then Throw_Total_Footer(4) = 0
            Throw_Total_Footer(4) = FormatAmount(Throw_Total_Footer(4) + CDbl(rstpk.Fields("v28").Value), 2)
            strArr(5) = FormatAmount(TDSAmount, 2)
            If Len(Trim(Throw_Total_Footer(5))) = 0 Then Throw_Total_Footer(5) = 0
            Throw_Total_Footer(5) = FormatAmount(Throw_Total_Footer(5) + TDSAmount, 2)
            strArr(6) = FormatAmount(rstpk.Fields("v70").Value, 2)
            strArr(7) = FormatAmount(Value_Opb, 2)
            strArr(8) = FormatAmount(Balance_Life, 2)
            ' Days is the period length for the rate. It equals Balance_Life when the remaining
            ' life itself limits the year, and 365 otherwise. In the example, 1425 is not equal to
            ' 365, so Days = 365.
            If Value_Opb = Balance_Life Then
                Days = Balance_Life
            Else
                Days = 365
            End If
            ' The rate is 1 less the residual value's share of the cost (5% of the cost) raised to 1
            ' over the remaining life measured in periods of Days. For example, 1425 / 365 ≈ 3.9
            ' periods.
            j = 1 - ((((rstpk.Fields("v69").Value + TDSAmount) * 0.05) / (rstpk.Fields("v69").Value + TDSAmount)) ^ (1 / (Value_Opb / Days)))
            strArr(9) = FormatAmount(j, 2)
            ' Depreciation is (v28 + additions) × rate × Balance_Life / Days. In the example, 0.05
            ' raised to 1 / (1425 / 365) is about 0.464, so j is about 0.536. With v28 = 10000 and
            ' no additions, this gives about 5357.
            totalAmount = ((rstpk.Fields("v28").Value + TDSAmount) * j * Balance_Life) / (Days)
            strArr(10) = FormatAmount(totalAmount, 2)
            If Len(Trim(Throw_Total_Footer(10))) = 0 Then Throw_Total_Footer(10) = 0
            Throw_Total_Footer(10) = FormatAmount(Throw_Total_Footer(10) + totalAmount, 2)
            ' Net block is v28 plus this period's additions, less the depreciation just computed.
            ' In the example, that is about 4643.
            tmpAmount = rstpk.Fields("v28").Value + TDSAmount - totalAmount
            strArr(11) = FormatAmount(tmpAmount, 2)
            If Len(Trim(Throw_Total_Footer(11))) = 0 Then Throw_Total_Footer(11) = 0
            Throw_Total_Footer(11) = FormatAmount(Throw_Total_Footer(11) + tmpAmount, 2)

            itmx = New ListViewItem(strArr)
            MastList.Items.Add(itmx)
            rstpk.MoveNext()
        Loop
        ' The same flags as the early exit are set here. As a result, a later call with
        ' RefreshReport checked returns without reloading.
        ReportOptions.tmpentercnt = True
        ReportOptions.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
        Exit Sub
    End Sub
End Class
