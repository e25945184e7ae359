' Builds a quarterly sales report for one party group in a ListView. It first guards against a
' reload, then lays out the columns and headings and queries the parties of the group that have
' sales transactions. For each party it runs one sales query grouped by month, folds the twelve
' monthly sums into four quarters plus a year total, and writes them as one row. Each row is also
' added into the running footer totals in Throw_Total_Footer. ReportFilters drives the layout and
' filters: index 3 picks quantity-and-amount or amount-only columns, indices 0 and 1 the optional
' MC filter, and index 4 the group name; AppGlobals.reportAbort can stop the party loop early.
Imports ADODB
Imports System.Data.SQLite

Partial Public Class MixReport
    ''' <summary>
    ''' Every argument is ByRef, so the caller sees the new value of ReportReload. The guard at the
    ''' top relies on that across calls, and the caller's footer array collects the column totals.
    ''' </summary>
    Public Sub loadSalesPartyGroupWiseStandardQuarterly2(ByRef LableHading As System.Windows.Forms.Label, ByRef PrgressBar As System.Windows.Forms.ProgressBar, ByRef MastList As System.Windows.Forms.ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As System.Windows.Forms.Label, ByRef Lbl_Header3 As System.Windows.Forms.Label, ByRef Lbl_Header4 As System.Windows.Forms.Label, ByRef Lbl_Header5 As System.Windows.Forms.Label, ByRef Lbl_Footer1 As System.Windows.Forms.Label, ByRef Lbl_Footer2 As System.Windows.Forms.Label, ByRef Lbl_Footer3 As System.Windows.Forms.Label, ByRef Lbl_Footer4 As System.Windows.Forms.Label, ByRef SelectedMaster() As String, ByRef RefreshReport As System.Windows.Forms.CheckBox, ByRef ReportReload As Boolean)
        Dim Para_SalesGroupBased As String = DatabaseHandles.ActiveModel
        Dim TotalRowsCount As Long
        Dim v() As Object, v2() As Object
        Dim rstMast, rstTrans As ADODB.Recordset
        Dim RowData() As String
        Dim Lst As System.Windows.Forms.ListViewItem
        Dim CmnQry, TmpSales, TmpQry As String
        Dim MastID As Long
        Dim tmpdate As Date, Cnt As Integer
        Dim Sales1 As Double, Sales2 As Double, Sales3 As Double, Sales5 As Double, Sales6 As Double
        Dim Sales7 As Double, Sales9 As Double, Sales10 As Double, Sales11 As Double, Sales12 As Double
        ' The first call, with ReportReload False, sets it to True and builds the report. A later
        ' call while RefreshReport is checked and ReportReload is still True only runs the same
        ' closing steps as the end of the method, then returns with the list untouched.
        If RefreshReport.Checked And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            System.Windows.Forms.Application.DoEvents()
            Exit Sub
        Else
            ReportReload = True
        End If

        LableHading.Text = "Party Group Wise Sales (Quarterly)"

        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()

        loadReportHeading(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        ' v2(0..11) gets the month number of each month of the books year, starting at the month
        ' of Comp_BooksFrom. Example: books from October gives 10, 11, 12, 1 … 9, so indices 0 to
        ' 2 make Q1. v gets the matching three-letter month names.
        ReDim v(12), v2(12)
        tmpdate = AppGlobals.Comp_BooksFrom
        For Cnt = 0 To 11
            v(Cnt) = Mid(MonthName(Month(DateAdd(DateInterval.Month, Cnt, tmpdate))), 1, 3)
            v2(Cnt) = Month(DateAdd(DateInterval.Month, Cnt, tmpdate))
        Next Cnt

        rstTrans = New ADODB.Recordset

        ' "Y" gives eleven columns: name, a quantity and amount pair per quarter, then total
        ' quantity and amount. "N" gives six: name, four quarter amounts, total. Any other value
        ' leaves only the name column.
        MastList.Columns.Add("Account Name", 200, HorizontalAlignment.Left)
        If ReportFilters(3) = "Y" Then
            MastList.Columns.Add("Q1 Qty.", 90, HorizontalAlignment.Right)
            MastList.Columns.Add("Amt.", 90, HorizontalAlignment.Right)
            MastList.Columns.Add("Q2 Qty.", 90, HorizontalAlignment.Right)
            MastList.Columns.Add("Amt.", 90, HorizontalAlignment.Right)
            MastList.Columns.Add("Q3 Qty.", 90, HorizontalAlignment.Right)
            MastList.Columns.Add("Amt.", 90, HorizontalAlignment.Right)
            MastList.Columns.Add("Q4 Qty.", 90, HorizontalAlignment.Right)
            MastList.Columns.Add("Amt.", 90, HorizontalAlignment.Right)
            MastList.Columns.Add("Total Qty", 120, HorizontalAlignment.Right)
            MastList.Columns.Add("Total Amt", 120, HorizontalAlignment.Right)
        ElseIf ReportFilters(3) = "N" Then
            MastList.Columns.Add("Q1", 140, HorizontalAlignment.Right)
            MastList.Columns.Add("Q2", 140, HorizontalAlignment.Right)
            MastList.Columns.Add("Q3", 140, HorizontalAlignment.Right)
            MastList.Columns.Add("Q4", 140, HorizontalAlignment.Right)
            MastList.Columns.Add("Total Amt", 160, HorizontalAlignment.Right)
        End If
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True


        loadHiddenColumns("SalesPartyGroupWiseStandardQuarterly2", MastList)
        ' Indices 0 to 13 are cleared for each party, and only 0 to 10 are ever filled, so the
        ' rest of the 101 slots stay empty.
        ReDim RowData(100)

        Lst = New ListViewItem

        ' Lbl_Header4 and Lbl_Header5 are assigned right after this call, so anything it puts
        ' there is replaced.
        loadReportHeading(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        ' The MC filter shown here matches the mastercode2 condition added to each party's query
        ' when ReportFilters(0) is "Y".
        If ReportFilters(0) = "Y" Then
            Lbl_Header4.Text = "Group : " & ReportFilters(4) & " , MC : " & ReportFilters(1)
        Else
            Lbl_Header4.Text = "Group : " & ReportFilters(4) & " , ALL MCs"
        End If
        Lbl_Header5.Text = "Quaterly"

        ' Parties are masters of type 2 that appear as v150 on a tran2 row of trantype 1 and
        ' vchtype 9 or 3. They must also fall under the parent groups whose codes MasterName2Code
        ' returns for the group name in ReportFilters(4). Those codes are pasted into the SQL
        ' text.
        CmnQry = "select code,name from master1 where mastertype=2 and code in(select v150 from tran2 as t where t.trantype=1 and t.vchtype in (9,3)) and " & _
                 "parentgrp in (" & MasterData.MasterName2Code(CStr(ReportFilters(4)), 1, 0) & ")"
        rstMast = New Recordset
        rstMast = QueryExecutor.RunSqlQueryReturn(CmnQry, 1)

        ' The counter starts at 1 and is read before it is raised, so with four parties the bar
        ' shows 25, 50, 75 and then 100 on the last party.
        TotalRowsCount = 1
        If rstMast.RecordCount > 0 Then
            Do While Not rstMast.EOF
                ' reportAbort is also set to True at the end of every run. If it is still True
                ' when this loop starts, the loop exits on the first party and the list keeps only
                ' its columns.
                If AppGlobals.reportAbort = True Then
                    Exit Do
                End If

                PrgressBar.Value = (TotalRowsCount / rstMast.RecordCount) * 100
                TotalRowsCount = TotalRowsCount + 1

                ' One query per party returns one row per month: the month number first, then the
                ' summed amount (v151) and quantity (v145). Under "Acc_Model" the month column is
                ' left unnamed; the loop below reads it by position, so matching works either way.
                TmpSales = "select * from(select "
                If Para_SalesGroupBased = "Acc_Model" Then
                    TmpSales = TmpSales & "  month(tran2.dated)"
                Else
                    TmpSales = TmpSales & "  month(tran2.dated) as m"
                End If

                ' The party and partycode subqueries repeat the master's own name and code on
                ' every month row. The row built below takes the name from rstMast instead.
                TmpSales = TmpSales & " , sum(v151) as amt, sum(v145) as qty, (select name from master1 as m where m.code in (" & rstMast.Fields("code").Value & "))" & _
                            "as party,"
                TmpSales = TmpSales & "(select code from master1 as m where m.code in (" & rstMast.Fields("code").Value & "))" & _
                                "as partycode "
                TmpSales = TmpSales & "from tran2 where vchtype in (9,3) and v150=" & rstMast.Fields("code").Value & " and trantype=1 "

                ' With the MC filter on, only transactions whose mastercode2 is among the codes
                ' for the MC name in ReportFilters(1) are summed.
                If ReportFilters(0) = "Y" Then
                    TmpSales = TmpSales & "  and mastercode2 in (" & MasterData.MasterName2Code(CStr(ReportFilters(1)), 11, 0) & ")"
                End If
                ' Only the twelve months of the books year from tmpdate are summed. Months whose
                ' summed quantity is zero are dropped, so their amounts never reach any column or
                ' footer.
                TmpSales = TmpSales & " and tran2.dated >= ? and tran2.dated < ? group by month(tran2.dated)) as v where v.qty<>0"

                ' The two ? placeholders take tmpdate and the date twelve months later, a
                ' half-open range that ends just before the same day a year on.
                rstTrans = AccountingVoucherUDT.RunParamQuery(TmpSales, New Object() {tmpdate, DateAdd(DateInterval.Month, 12, tmpdate)})

                TmpQry = ""

                ' MastID is reset to this sentinel for every party. The first month row of each
                ' party therefore clears RowData and the accumulators before any sum is added.
                MastID = 999999999999999999
                Dim empty1 As Object = ""

                If rstTrans.RecordCount <> 0 Then
                    Do While Not rstTrans.EOF


                        If MastID = 999999999999999999 Or MastID <> rstMast.Fields("code").Value Then
                            If MastID <> 999999999999999999 Then
                                MastList.Items.Add(Lst)
                            End If
                            RowData(0) = "" : RowData(1) = "" : RowData(2) = "" : RowData(3) = ""
                            RowData(4) = "" : RowData(5) = "" : RowData(6) = "" : RowData(7) = "" : RowData(8) = "" : RowData(9) = ""
                            RowData(10) = "" : RowData(11) = "" : RowData(12) = "" : RowData(13) = ""
                            ' Accumulators: Sales3 and Sales1 hold Q1 quantity and amount, Sales7
                            ' and Sales5 Q2, Sales9 and Sales2 Q3, Sales10 and Sales6 Q4. Sales11
                            ' and Sales12 sum all four quarters.
                            Sales1 = 0 : Sales2 = 0 : Sales3 = 0 : Sales5 = 0 : Sales6 = 0 : Sales7 = 0 : Sales9 = 0 : Sales10 = 0 : Sales11 = 0 : Sales12 = 0
                        End If


                        ' The name is written only while MastID still differs from the party code,
                        ' which is on the first month row.
                        If MastID <> rstMast.Fields("code").Value Then
                            RowData(0) = rstMast.Fields("name").Value
                        End If

                        ' Months are matched by month number, each one month of the books year.
                        ' A month's sales fall into the quarter given by its position after
                        ' Comp_BooksFrom. Example: books from April puts 7, 8 and 9 in Q2.
                        If rstTrans.Fields(0).Value = v2(0) Or rstTrans.Fields(0).Value = v2(1) Or rstTrans.Fields(0).Value = v2(2) Then
                            Sales3 = Sales3 + rstTrans.Fields("qty").Value
                            Sales1 = Sales1 + rstTrans.Fields("amt").Value
                            Sales11 = Sales11 + rstTrans.Fields("qty").Value
                            Sales12 = Sales12 + rstTrans.Fields("amt").Value
                        ElseIf rstTrans.Fields(0).Value = v2(3) Or rstTrans.Fields(0).Value = v2(4) Or rstTrans.Fields(0).Value = v2(5) Then
                            Sales7 = Sales7 + rstTrans.Fields("qty").Value
                            Sales5 = Sales5 + rstTrans.Fields("amt").Value
                            Sales11 = Sales11 + rstTrans.Fields("qty").Value
                            Sales12 = Sales12 + rstTrans.Fields("amt").Value
                        ElseIf rstTrans.Fields(0).Value = v2(6) Or rstTrans.Fields(0).Value = v2(7) Or rstTrans.Fields(0).Value = v2(8) Then
                            Sales9 = Sales9 + rstTrans.Fields("qty").Value
                            Sales2 = Sales2 + rstTrans.Fields("amt").Value
                            Sales11 = Sales11 + rstTrans.Fields("qty").Value
                            Sales12 = Sales12 + rstTrans.Fields("amt").Value
                        ElseIf rstTrans.Fields(0).Value = v2(9) Or rstTrans.Fields(0).Value = v2(10) Or rstTrans.Fields(0).Value = v2(11) Then
                            ' v2 holds each of the twelve month numbers once, so every month row
                            ' the query returns lands in exactly one of these four branches.
                            Sales10 = Sales10 + rstTrans.Fields("qty").Value
                            Sales6 = Sales6 + rstTrans.Fields("amt").Value
                            Sales11 = Sales11 + rstTrans.Fields("qty").Value
                            Sales12 = Sales12 + rstTrans.Fields("amt").Value
                        End If

                        ' Storing the code here stops the reset branch above from running again
                        ' for the same party's later months.
                        MastID = rstMast.Fields("code").Value
                        rstTrans.MoveNext()
                    Loop

                        ' Amount-only layout: cells 1 to 4 get the quarter amounts and cell 5 the
                        ' year amount. A zero sum leaves its cell blank and its footer untouched.
                        ' Example: Q2 amount 250 adds 250 to Throw_Total_Footer(2).
                        If ReportFilters(3) = "N" Then
                            If Sales1 <> 0 Then
                                RowData(1) = FormatAmount(Sales1, 2)
                                ' A blank footer cell is seeded with 0 so CDbl has a number to
                                ' read. Each footer is stored back as a formatted string and
                                ' parsed again for the next party.
                                If Len(Trim(Throw_Total_Footer(1))) = 0 Then Throw_Total_Footer(1) = 0
                                Throw_Total_Footer(1) = FormatAmount(CDbl(Throw_Total_Footer(1)) + CDbl(Sales1), 2)
                            End If
                            If Sales5 <> 0 Then
                                RowData(2) = FormatAmount(Sales5, 2)
                                If Len(Trim(Throw_Total_Footer(2))) = 0 Then Throw_Total_Footer(2) = 0
                                Throw_Total_Footer(2) = FormatAmount(CDbl(Throw_Total_Footer(2)) + CDbl(Sales5), 2)
                            End If
                            If Sales2 <> 0 Then
                                RowData(3) = FormatAmount(Sales2, 2)
                                If Len(Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0
                                Throw_Total_Footer(3) = FormatAmount(CDbl(Throw_Total_Footer(3)) + CDbl(Sales2), 2)
                            End If
                            If Sales6 <> 0 Then
                                RowData(4) = FormatAmount(Sales6, 2)
                                If Len(Trim(Throw_Total_Footer(4))) = 0 Then Throw_Total_Footer(4) = 0
                                Throw_Total_Footer(4) = FormatAmount(CDbl(Throw_Total_Footer(4)) + CDbl(Sales6), 2)
                            End If
                            If Sales12 <> 0 Then
                                RowData(5) = FormatAmount(Sales12, 2)
                                If Len(Trim(Throw_Total_Footer(5))) = 0 Then Throw_Total_Footer(5) = 0
                                Throw_Total_Footer(5) = FormatAmount(CDbl(Throw_Total_Footer(5)) + CDbl(Sales12), 2)
                            End If
                        ElseIf ReportFilters(3) = "Y" Then
                            ' Quantities are shown and totalled with their sign reversed, while
                            ' amounts keep theirs. Example: a Q1 quantity of 12 shows as
                            ' FormatAmount(-12, 2) and adds -12 to Throw_Total_Footer(1).
                            If Sales3 <> 0 Then
                                RowData(1) = FormatAmount(Sales3 * -1, 2)
                                If Len(Trim(Throw_Total_Footer(1))) = 0 Then Throw_Total_Footer(1) = 0
                                Throw_Total_Footer(1) = FormatAmount(CDbl(Throw_Total_Footer(1)) + CDbl(Sales3 * -1), 2)
                            End If
                            If Sales1 <> 0 Then
                                RowData(2) = FormatAmount(Sales1, 2)
                                If Len(Trim(Throw_Total_Footer(2))) = 0 Then Throw_Total_Footer(2) = 0
                                Throw_Total_Footer(2) = FormatAmount(CDbl(Throw_Total_Footer(2)) + CDbl(Sales1), 2)
                            End If
                            If Sales7 <> 0 Then
                                RowData(3) = FormatAmount(Sales7 * -1, 2)
                                If Len(Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0
                                Throw_Total_Footer(3) = FormatAmount(CDbl(Throw_Total_Footer(3)) + CDbl(Sales7 * -1), 2)
                            End If
                            If Sales5 <> 0 Then
                                RowData(4) = FormatAmount(Sales5, 2)
                                If Len(Trim(Throw_Total_Footer(4))) = 0 Then Throw_Total_Footer(4) = 0
                                Throw_Total_Footer(4) = FormatAmount(CDbl(Throw_Total_Footer(4)) + CDbl(Sales5), 2)
                            End If
                            If Sales9 <> 0 Then
                                RowData(5) = FormatAmount(Sales9 * -1, 2)
                                If Len(Trim(Throw_Total_Footer(5))) = 0 Then Throw_Total_Footer(5) = 0
                                Throw_Total_Footer(5) = FormatAmount(CDbl(Throw_Total_Footer(5)) + CDbl(Sales9 * -1), 2)
                            End If
                            If Sales2 <> 0 Then
                                RowData(6) = FormatAmount(Sales2, 2)
                                If Len(Trim(Throw_Total_Footer(6))) = 0 Then Throw_Total_Footer(6) = 0
                                Throw_Total_Footer(6) = FormatAmount(CDbl(Throw_Total_Footer(6)) + CDbl(Sales2), 2)
                            End If
                            If Sales10 <> 0 Then
                                RowData(7) = FormatAmount(Sales10 * -1, 2)
                                If Len(Trim(Throw_Total_Footer(7))) = 0 Then Throw_Total_Footer(7) = 0
                                Throw_Total_Footer(7) = FormatAmount(CDbl(Throw_Total_Footer(7)) + CDbl(Sales10 * -1), 2)
                            End If
                            If Sales6 <> 0 Then
                                RowData(8) = FormatAmount(Sales6, 2)
                                If Len(Trim(Throw_Total_Footer(8))) = 0 Then Throw_Total_Footer(8) = 0
                                Throw_Total_Footer(8) = FormatAmount(CDbl(Throw_Total_Footer(8)) + CDbl(Sales6), 2)
                            End If
                            ' Sales11 is the sum of the four quarter quantities, so after the sign
                            ' flip this cell equals the sum of cells 1, 3, 5 and 7.
                            If Sales11 <> 0 Then
                                RowData(9) = FormatAmount(Sales11 * -1, 2)
                                If Len(Trim(Throw_Total_Footer(9))) = 0 Then Throw_Total_Footer(9) = 0
                                Throw_Total_Footer(9) = FormatAmount(CDbl(Throw_Total_Footer(9)) + CDbl(Sales11 * -1), 2)
                            End If
                            If Sales12 <> 0 Then
                                RowData(10) = FormatAmount(Sales12, 2)
                                If Len(Trim(Throw_Total_Footer(10))) = 0 Then Throw_Total_Footer(10) = 0
                                Throw_Total_Footer(10) = FormatAmount(CDbl(Throw_Total_Footer(10)) + CDbl(Sales12), 2)
                            End If

                        End If

                        ' The first element of RowData becomes the item text (the party name), and
                        ' the later elements become its subitems.
                        Lst = New ListViewItem(RowData)
                        ' The tag is a semicolon-separated list: "partySaleTrans", the party name
                        ' looked up from its code, "ALL", two empty fields, "ONE", an empty field,
                        ' the MC name from ReportFilters(1), getMastName(4) and getMastName(3),
                        ' then "Y" and "Y", with a trailing semicolon.
                        Lst.Tag = "partySaleTrans" & ";" & MasterData.MasterCode2Name(rstMast.Fields("code").Value) & ";" & "ALL" & ";" & ";" & ";" & "ONE" & ";" & ";" & ReportFilters(1) & ";" & getMastName(4, False) & ";" & getMastName(3, False) & ";" & "Y" & ";" & "Y" & ";"

                        If MastID = 999999999999999999 Or MastID <> rstMast.Fields("code").Value Then
                            MastList.Items.Add(Lst)
                        End If

                        ' The finished row is added here, once each party's month rows have been
                        ' summed.
                        MastList.Items.Add(Lst)
                End If
                rstMast.MoveNext()
            Loop
        End If
        ' These closing steps match the reload exit at the top. reportAbort is left True here, and
        ' the party loop tests it on its next run.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        System.Windows.Forms.Application.DoEvents()
    End Sub
End Class
