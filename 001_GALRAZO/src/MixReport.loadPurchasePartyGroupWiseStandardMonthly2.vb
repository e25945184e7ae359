' Builds a monthly purchase report in a ListView with one line per party of a chosen group and one
' column per month of the books year (a quantity and amount pair, or the amount alone), followed
' by total columns. Grand totals for each column go into the footer array. A first query lists the
' parties in the group that have purchase lines, and a second, parameterised query per party sums
' quantity and amount by calendar month. Each result month is placed by matching its month number
' against the books-year month list. The shared AppGlobals.reportAbort flag can stop both loops,
' and every path out of the method ends at Label1, which raises that flag again.
Partial Public Class MixReport
    ''' <summary>
    ''' ReportFilters positions read here: 0 = "Y" to filter by the MC named at 1, 1 = that MC name
    ''' (also copied into each row tag), 3 = "Y" for the quantity and amount layout, 4 = group name.
    ''' Throw_Total_Footer is written by column index, so the "Y" layout needs at least 27 elements
    ''' and the other at least 14. If AppGlobals.reportAbort is already True on entry, the party
    ''' loop exits before its first party.
    ''' </summary>
    Sub loadPurchasePartyGroupWiseStandardMonthly2(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim ReportProgressCount As Long
        ' gridStyle only decides whether the month column of the per-party query gets an alias.
        ' Values are read from that column by position, so either form works.
        Dim gridStyle As String = DatabaseHandles.ActiveModel

        ' When the refresh box is ticked and a build has already run, this call does not rebuild.
        ' It raises the entry and abort flags, hides the progress bar and jumps to Label1, which
        ' repeats those steps.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            ' DoEvents lets the form process pending messages so the hidden progress bar is
            ' repainted before the method returns.
            Application.DoEvents()
            GoTo Label1
        End If

        ' Marks that a build has started, so a later call with RefreshReport ticked takes the
        ' early-exit path above.
        ReportReload = True

        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()
        ' Throw_Foot receives the header and footer labels and the totals array before any total
        ' is added. It is called again once the columns exist.
        Throw_Foot(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        ' ss holds the three-letter month captions and ss1 the matching month numbers, both in
        ' books-year order. Only indexes 0 to 11 are filled.
        Dim ss(12) As Object
        Dim s() As String
        Dim row As ListViewItem

        Dim ss1(12) As Object
        ' Both the column captions and the date range of every per-party query start from this
        ' books-start date.
        Dim mcode As DateTime = AppGlobals.Comp_BooksFrom
        ' Example: books from 1 April give ss(0) = "Apr" with ss1(0) = 4, ss(8) = "Dec" with
        ' ss1(8) = 12, ss(9) = "Jan" with ss1(9) = 1, and ss(11) = "Mar" with ss1(11) = 3. Mid
        ' keeps the first three characters of the month name.
        For i As Integer = 0 To 11
            ss(i) = Mid(MonthName(Month(DateAdd(DateInterval.Month, i, mcode))), 1, 3)
            ss1(i) = Month(DateAdd(DateInterval.Month, i, mcode))
        Next
        ' Column 0 holds the party name. In both layouts a column's index equals the slot in s and
        ' in Throw_Total_Footer that the loop fills for it.
        MastList.Columns.Add("Account Name", 180, HorizontalAlignment.Left)
        ' "Y" layout, 27 columns: for month index i, quantity sits at 2i+1 and amount at 2i+2,
        ' then total quantity at 25 and total amount at 26. Only the quantity header carries the
        ' month caption.
        If ReportFilters(3) = "Y" Then
            MastList.Columns.Add(ss(0) & " Qty.", 70, HorizontalAlignment.Right)
            MastList.Columns.Add("Amt.", 70, HorizontalAlignment.Right)
            MastList.Columns.Add(ss(1) & " Qty.", 70, HorizontalAlignment.Right)
            MastList.Columns.Add("Amt.", 70, HorizontalAlignment.Right)
            MastList.Columns.Add(ss(2) & " Qty.", 70, HorizontalAlignment.Right)
            MastList.Columns.Add("Amt.", 70, HorizontalAlignment.Right)
            MastList.Columns.Add(ss(3) & " Qty.", 70, HorizontalAlignment.Right)
            MastList.Columns.Add("Amt.", 70, HorizontalAlignment.Right)
            MastList.Columns.Add(ss(4) & " Qty.", 70, HorizontalAlignment.Right)
            MastList.Columns.Add("Amt.", 70, HorizontalAlignment.Right)
            MastList.Columns.Add(ss(5) & " Qty.", 70, HorizontalAlignment.Right)
            MastList.Columns.Add("Amt.", 70, HorizontalAlignment.Right)
            MastList.Columns.Add(ss(6) & " Qty.", 70, HorizontalAlignment.Right)
            MastList.Columns.Add("Amt.", 70, HorizontalAlignment.Right)
            MastList.Columns.Add(ss(7) & " Qty.", 70, HorizontalAlignment.Right)
            MastList.Columns.Add("Amt.", 70, HorizontalAlignment.Right)
            MastList.Columns.Add(ss(8) & " Qty.", 70, HorizontalAlignment.Right)
            MastList.Columns.Add("Amt.", 70, HorizontalAlignment.Right)
            MastList.Columns.Add(ss(9) & " Qty.", 70, HorizontalAlignment.Right)
            MastList.Columns.Add("Amt.", 70, HorizontalAlignment.Right)
            MastList.Columns.Add(ss(10) & " Qty.", 70, HorizontalAlignment.Right)
            MastList.Columns.Add("Amt.", 70, HorizontalAlignment.Right)
            MastList.Columns.Add(ss(11) & " Qty.", 70, HorizontalAlignment.Right)
            MastList.Columns.Add("Amt.", 70, HorizontalAlignment.Right)
            MastList.Columns.Add("Total Qty", 70, HorizontalAlignment.Right)
            MastList.Columns.Add("Total Amt", 70, HorizontalAlignment.Right)
        ElseIf ReportFilters(3) = "N" Then
            MastList.Columns.Add(ss(0), 70, HorizontalAlignment.Right)
            MastList.Columns.Add(ss(1), 70, HorizontalAlignment.Right)
            MastList.Columns.Add(ss(2), 70, HorizontalAlignment.Right)
            MastList.Columns.Add(ss(3), 70, HorizontalAlignment.Right)
            MastList.Columns.Add(ss(4), 70, HorizontalAlignment.Right)
            MastList.Columns.Add(ss(5), 70, HorizontalAlignment.Right)
            MastList.Columns.Add(ss(6), 70, HorizontalAlignment.Right)
            MastList.Columns.Add(ss(7), 70, HorizontalAlignment.Right)
            MastList.Columns.Add(ss(8), 70, HorizontalAlignment.Right)
            MastList.Columns.Add(ss(9), 70, HorizontalAlignment.Right)
            MastList.Columns.Add(ss(10), 70, HorizontalAlignment.Right)
            MastList.Columns.Add(ss(11), 70, HorizontalAlignment.Right)
            MastList.Columns.Add("Total Amt", 100, HorizontalAlignment.Right)
        End If
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        ' Show_List_Intials receives this report's key and the list after all of its columns
        ' exist.
        Show_List_Intials("PurchasePartyGroupWiseStandardMonthly2", MastList)


        ' s is the single row buffer reused for every party. Slots 0 to 30 are cleared per party,
        ' which covers 26, the highest index either layout uses.
        ReDim s(100)
        ' row starts as an empty item and is replaced with a new item built from s on every result
        ' row.
        row = New ListViewItem

        Throw_Foot(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        ' Header 4 shows the group together with either the MC filter name or "All MCs", following
        ' ReportFilters(0).
        If ReportFilters(0) = "Y" Then
            Lbl_Header4.Text = "Group : " & ReportFilters(4) & " , MC : " & ReportFilters(1)
        Else
            Lbl_Header4.Text = "Group : " & ReportFilters(4) & " , All MCs "
        End If
        Lbl_Header5.Text = "Selected"
        Dim Qry1, CNT As String
        ' Selects parties: masters of type 2 whose parentgrp is among the codes for the group in
        ' ReportFilters(4) and that appear as v150 in a tran2 line with trantype 1 and vchtype 2
        ' or 10. A party found here can still yield no rows once the date range, MC filter and
        ' qty<>0 test of the second query are applied.
        Qry1 = "select code from master1 where mastertype=2 and code in(select v150 from tran2 as t where t.trantype=1 and t.vchtype in (2,10)) and parentgrp in (" & MasterData.MasterName2Code(ReportFilters(4), 1, 0) & ")"
        Dim RSetCNT2 As New ADODB.Recordset
        RSetCNT2 = QueryExecutor.RunSqlQueryReturn(Qry1, 1)
        ' The counter starts at 1 so the bar reaches 100 on the last party. With 3 parties,
        ' 1/3*100 becomes 33 when assigned to Value, then 67, then 100.
        ReportProgressCount = 1
        ' If no party matches, nothing is added and the list keeps only its columns and headers.
        If RSetCNT2.RecordCount > 0 Then
            Do While Not RSetCNT2.EOF
                ' Exit Do leaves the party loop and falls through to Label1, keeping the lines
                ' already added.
                If AppGlobals.reportAbort = True Then Exit Do
                PrgressBar.Value = (ReportProgressCount / RSetCNT2.RecordCount) * 100
                ReportProgressCount = ReportProgressCount + 1

                ' Per-party query: the inner select groups the party's purchase lines by month,
                ' returning the month number first, sum(v151) as amt, sum(v145) as qty, and the
                ' party's name and code from master1. The outer select keeps only months whose qty
                ' is not 0. The month is read as Fields(0) because in "Acc_Model" it has no alias.
                CNT = "select * from(select "
                If gridStyle = "Acc_Model" Then
                    CNT = CNT & " month(tran2.dated)"
                Else
                    CNT = CNT & " month(tran2.dated) as m"
                End If
                CNT = CNT & ", sum(v151) as amt, sum(v145) as qty, (select name from master1 as m where m.code in (" & RSetCNT2.Fields("code").Value & "))as party,"
                CNT = CNT & "(select code from master1 as m where m.code in (" & RSetCNT2.Fields("code").Value & "))as partycode "
                CNT = CNT & "from tran2 where vchtype in (2,10) and v150=" & RSetCNT2.Fields("code").Value & " and trantype=1"
                ' The MC filter keeps only lines whose mastercode2 is among the codes for the MC
                ' named in ReportFilters(1).
                If ReportFilters(0) = "Y" Then
                    CNT = CNT & "  and mastercode2 in (" & MasterData.MasterName2Code(ReportFilters(1), 11, 0) & ")"
                End If
                ' Only the twelve months of the books year from mcode are grouped, so each calendar
                ' month stands for one month of that year. Months whose quantity sums to 0 are
                ' dropped, and their amount is dropped with them.
                CNT = CNT & " and tran2.dated >= ? and tran2.dated < ? group by month(tran2.dated)) as v where v.qty<>0"
                Dim RSetCNT As New ADODB.Recordset
                ' The two ? parameters bind in order: mcode, then mcode plus 12 months. The range
                ' includes the start day and excludes the same day one year later, so books from 1
                ' April cover every line up to the end of the following 31 March.
                RSetCNT = AccountingVoucherUDT.RunParamQuery(CNT, New Object() {mcode, DateAdd(DateInterval.Month, 12, mcode)})
                Dim Compare1 As String = ""
                ' tmpCode1 starts as a marker meaning no line has been started yet. Its
                ' initializer runs on every pass of the party loop, so each party starts from the
                ' marker.
                Dim tmpCode1 As Long = 999999999999999999
                Dim tmpDesp1
                tmpDesp1 = ""
                ' DiscSUM is the party's running quantity and RCMSUM its running amount. They have
                ' no initializer and are zeroed when the party's first row arrives.
                Dim RCMSUM, DiscSUM As Double
                ' A party left with no rows after the filters gets no list line.
                If RSetCNT.RecordCount <> 0 Then
                    Do While Not RSetCNT.EOF
                        ' GoTo leaves both loops for Label1, and the line being built for this
                        ' party is not added.
                        If AppGlobals.reportAbort = True Then GoTo Label1
                        ' Every row of this result has the same partycode, since the query filters
                        ' on one v150 code. This block therefore runs on the first row only,
                        ' clearing slots 0 to 30 and both sums, and the add on the next line does
                        ' not fire while tmpCode1 still holds the marker.
                        If tmpCode1 = 999999999999999999 Or tmpCode1 <> RSetCNT.Fields("partycode").Value Then
                            If tmpCode1 <> 999999999999999999 Then MastList.Items.Add(row)
                            s(0) = ""
                            s(1) = ""
                            s(2) = ""
                            s(3) = ""
                            s(4) = ""
                            s(5) = ""
                            s(6) = ""
                            s(7) = ""
                            s(8) = ""
                            s(9) = ""
                            s(10) = ""
                            s(11) = ""
                            s(12) = ""
                            s(13) = ""
                            s(14) = ""
                            s(15) = ""
                            s(16) = ""
                            s(17) = ""
                            s(18) = ""
                            s(19) = ""
                            s(20) = ""
                            s(21) = ""
                            s(22) = ""
                            s(23) = ""
                            s(24) = ""
                            s(25) = ""
                            s(26) = ""
                            s(27) = ""
                            s(28) = ""
                            s(29) = ""
                            s(30) = ""
                            DiscSUM = 0
                            RCMSUM = 0
                        End If
                        ' Writes the party name into column 0 on the party's first row.
                        If tmpCode1 <> RSetCNT.Fields("partycode").Value Then s(0) = RSetCNT.Fields("party").Value
                        ' The month is located by comparing Fields(0) with ss1. Example with books
                        ' from April: month 6 equals ss1(2), so the "Y" layout writes quantity to
                        ' s(5) and amount to s(6), while the amount-only layout writes the amount
                        ' to s(3).
                        If RSetCNT.Fields(0).Value = ss1(0) Then
                            If ReportFilters(3) = "Y" Then
                                s(1) = FormatAmount(RSetCNT.Fields("qty").Value, 2)
                                ' A blank footer slot is treated as 0, the row's quantity is
                                ' added, and the sum is stored back formatted to 2 decimals. Every
                                ' month slot and total slot below follows the same pattern, using
                                ' the same index as the column it totals.
                                If Len(Trim(Throw_Total_Footer(1))) = 0 Then Throw_Total_Footer(1) = 0
                                Throw_Total_Footer(1) = FormatAmount(CDbl(Throw_Total_Footer(1)) + CDbl(RSetCNT.Fields("qty").Value), 2)
                                s(2) = FormatAmount(RSetCNT.Fields("amt").Value, 2)
                                If Len(Trim(Throw_Total_Footer(2))) = 0 Then Throw_Total_Footer(2) = 0
                                Throw_Total_Footer(2) = FormatAmount(CDbl(Throw_Total_Footer(2)) + CDbl(RSetCNT.Fields("amt").Value), 2)
                                ' These running sums feed the total columns written after the
                                ' month match.
                                DiscSUM = DiscSUM + RSetCNT.Fields("qty").Value
                                RCMSUM = RCMSUM + RSetCNT.Fields("amt").Value
                            Else
                                ' In the amount-only layout, month index 0 writes only the amount
                                ' to slot 1, and only RCMSUM grows.
                                s(1) = FormatAmount(RSetCNT.Fields("amt").Value, 2)
                                If Len(Trim(Throw_Total_Footer(1))) = 0 Then Throw_Total_Footer(1) = 0
                                Throw_Total_Footer(1) = FormatAmount(CDbl(Throw_Total_Footer(1)) + CDbl(RSetCNT.Fields("amt").Value), 2)
                                RCMSUM = RCMSUM + RSetCNT.Fields("amt").Value
                            End If
                        ElseIf (RSetCNT.Fields(0).Value = ss1(1)) Then
                            If ReportFilters(3) = "Y" Then
                                s(3) = FormatAmount(RSetCNT.Fields("qty").Value, 2)
                                If Len(Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0
                                Throw_Total_Footer(3) = FormatAmount(CDbl(Throw_Total_Footer(3)) + CDbl(RSetCNT.Fields("qty").Value), 2)
                                s(4) = FormatAmount(RSetCNT.Fields("amt").Value, 2)
                                If Len(Trim(Throw_Total_Footer(4))) = 0 Then Throw_Total_Footer(4) = 0
                                Throw_Total_Footer(4) = FormatAmount(CDbl(Throw_Total_Footer(4)) + CDbl(RSetCNT.Fields("amt").Value), 2)
                                DiscSUM = DiscSUM + RSetCNT.Fields("qty").Value
                                RCMSUM = RCMSUM + RSetCNT.Fields("amt").Value
                            Else
                                s(2) = FormatAmount(RSetCNT.Fields("amt").Value, 2)
                                If Len(Trim(Throw_Total_Footer(2))) = 0 Then Throw_Total_Footer(2) = 0
                                Throw_Total_Footer(2) = FormatAmount(CDbl(Throw_Total_Footer(2)) + CDbl(RSetCNT.Fields("amt").Value), 2)
                                RCMSUM = RCMSUM + RSetCNT.Fields("amt").Value
                            End If
                        ElseIf (RSetCNT.Fields(0).Value = ss1(2)) Then
                            If ReportFilters(3) = "Y" Then
                                s(5) = FormatAmount(RSetCNT.Fields("qty").Value, 2)
                                If Len(Trim(Throw_Total_Footer(5))) = 0 Then Throw_Total_Footer(5) = 0
                                Throw_Total_Footer(5) = FormatAmount(CDbl(Throw_Total_Footer(5)) + CDbl(RSetCNT.Fields("qty").Value), 2)
                                s(6) = FormatAmount(RSetCNT.Fields("amt").Value, 2)
                                If Len(Trim(Throw_Total_Footer(6))) = 0 Then Throw_Total_Footer(6) = 0
                                Throw_Total_Footer(6) = FormatAmount(CDbl(Throw_Total_Footer(6)) + CDbl(RSetCNT.Fields("amt").Value), 2)
                                DiscSUM = DiscSUM + RSetCNT.Fields("qty").Value
                                RCMSUM = RCMSUM + RSetCNT.Fields("amt").Value
                            Else
                                s(3) = FormatAmount(RSetCNT.Fields("amt").Value, 2)
                                If Len(Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0
                                Throw_Total_Footer(3) = FormatAmount(CDbl(Throw_Total_Footer(3)) + CDbl(RSetCNT.Fields("amt").Value), 2)
                                RCMSUM = RCMSUM + RSetCNT.Fields("amt").Value
                            End If
                        ElseIf (RSetCNT.Fields(0).Value = ss1(3)) Then
                            If ReportFilters(3) = "Y" Then
                                s(7) = FormatAmount(RSetCNT.Fields("qty").Value, 2)
                                If Len(Trim(Throw_Total_Footer(7))) = 0 Then Throw_Total_Footer(7) = 0
                                Throw_Total_Footer(7) = FormatAmount(CDbl(Throw_Total_Footer(7)) + CDbl(RSetCNT.Fields("qty").Value), 2)
                                s(8) = FormatAmount(RSetCNT.Fields("amt").Value, 2)
                                If Len(Trim(Throw_Total_Footer(8))) = 0 Then Throw_Total_Footer(8) = 0
                                Throw_Total_Footer(8) = FormatAmount(CDbl(Throw_Total_Footer(8)) + CDbl(RSetCNT.Fields("amt").Value), 2)
                                DiscSUM = DiscSUM + RSetCNT.Fields("qty").Value
                                RCMSUM = RCMSUM + RSetCNT.Fields("amt").Value
                            Else
                                s(4) = FormatAmount(RSetCNT.Fields("amt").Value, 2)
                                If Len(Trim(Throw_Total_Footer(4))) = 0 Then Throw_Total_Footer(4) = 0
                                Throw_Total_Footer(4) = FormatAmount(CDbl(Throw_Total_Footer(4)) + CDbl(RSetCNT.Fields("amt").Value), 2)
                                RCMSUM = RCMSUM + RSetCNT.Fields("amt").Value
                            End If
                        ElseIf (RSetCNT.Fields(0).Value = ss1(4)) Then
                            If ReportFilters(3) = "Y" Then
                                s(9) = FormatAmount(RSetCNT.Fields("qty").Value, 2)
                                If Len(Trim(Throw_Total_Footer(9))) = 0 Then Throw_Total_Footer(9) = 0
                                Throw_Total_Footer(9) = FormatAmount(CDbl(Throw_Total_Footer(9)) + CDbl(RSetCNT.Fields("qty").Value), 2)
                                s(10) = FormatAmount(RSetCNT.Fields("amt").Value, 2)
                                If Len(Trim(Throw_Total_Footer(10))) = 0 Then Throw_Total_Footer(10) = 0
                                Throw_Total_Footer(10) = FormatAmount(CDbl(Throw_Total_Footer(10)) + CDbl(RSetCNT.Fields("amt").Value), 2)
                                DiscSUM = DiscSUM + RSetCNT.Fields("qty").Value
                                RCMSUM = RCMSUM + RSetCNT.Fields("amt").Value
                            Else
                                s(5) = FormatAmount(RSetCNT.Fields("amt").Value, 2)
                                If Len(Trim(Throw_Total_Footer(5))) = 0 Then Throw_Total_Footer(5) = 0
                                Throw_Total_Footer(5) = FormatAmount(CDbl(Throw_Total_Footer(5)) + CDbl(RSetCNT.Fields("amt").Value), 2)
                                RCMSUM = RCMSUM + RSetCNT.Fields("amt").Value
                            End If
                        ElseIf (RSetCNT.Fields(0).Value = ss1(5)) Then
                            If ReportFilters(3) = "Y" Then
                                s(11) = FormatAmount(RSetCNT.Fields("qty").Value, 2)
                                If Len(Trim(Throw_Total_Footer(11))) = 0 Then Throw_Total_Footer(11) = 0
                                Throw_Total_Footer(11) = FormatAmount(CDbl(Throw_Total_Footer(11)) + CDbl(RSetCNT.Fields("qty").Value), 2)
                                s(12) = FormatAmount(RSetCNT.Fields("amt").Value, 2)
                                If Len(Trim(Throw_Total_Footer(12))) = 0 Then Throw_Total_Footer(12) = 0
                                Throw_Total_Footer(12) = FormatAmount(CDbl(Throw_Total_Footer(12)) + CDbl(RSetCNT.Fields("amt").Value), 2)
                                DiscSUM = DiscSUM + RSetCNT.Fields("qty").Value
                                RCMSUM = RCMSUM + RSetCNT.Fields("amt").Value
                            Else
                                s(6) = FormatAmount(RSetCNT.Fields("amt").Value, 2)
                                If Len(Trim(Throw_Total_Footer(6))) = 0 Then Throw_Total_Footer(6) = 0
                                Throw_Total_Footer(6) = FormatAmount(CDbl(Throw_Total_Footer(6)) + CDbl(RSetCNT.Fields("amt").Value), 2)
                                RCMSUM = RCMSUM + RSetCNT.Fields("amt").Value
                            End If
                        ElseIf (RSetCNT.Fields(0).Value = ss1(6)) Then
                            If ReportFilters(3) = "Y" Then
                                s(13) = FormatAmount(RSetCNT.Fields("qty").Value, 2)
                                If Len(Trim(Throw_Total_Footer(13))) = 0 Then Throw_Total_Footer(13) = 0
                                Throw_Total_Footer(13) = FormatAmount(CDbl(Throw_Total_Footer(13)) + CDbl(RSetCNT.Fields("qty").Value), 2)
                                s(14) = FormatAmount(RSetCNT.Fields("amt").Value, 2)
                                If Len(Trim(Throw_Total_Footer(14))) = 0 Then Throw_Total_Footer(14) = 0
                                Throw_Total_Footer(14) = FormatAmount(CDbl(Throw_Total_Footer(14)) + CDbl(RSetCNT.Fields("amt").Value), 2)
                                DiscSUM = DiscSUM + RSetCNT.Fields("qty").Value
                                RCMSUM = RCMSUM + RSetCNT.Fields("amt").Value
                            Else
                                s(7) = FormatAmount(RSetCNT.Fields("amt").Value, 2)
                                If Len(Trim(Throw_Total_Footer(7))) = 0 Then Throw_Total_Footer(7) = 0
                                Throw_Total_Footer(7) = FormatAmount(CDbl(Throw_Total_Footer(7)) + CDbl(RSetCNT.Fields("amt").Value), 2)
                                RCMSUM = RCMSUM + RSetCNT.Fields("amt").Value
                            End If
                        ElseIf (RSetCNT.Fields(0).Value = ss1(7)) Then
                            If ReportFilters(3) = "Y" Then
                                s(15) = FormatAmount(RSetCNT.Fields("qty").Value, 2)
                                If Len(Trim(Throw_Total_Footer(15))) = 0 Then Throw_Total_Footer(15) = 0
                                Throw_Total_Footer(15) = FormatAmount(CDbl(Throw_Total_Footer(15)) + CDbl(RSetCNT.Fields("qty").Value), 2)
                                s(16) = FormatAmount(RSetCNT.Fields("amt").Value, 2)
                                If Len(Trim(Throw_Total_Footer(16))) = 0 Then Throw_Total_Footer(16) = 0
                                Throw_Total_Footer(16) = FormatAmount(CDbl(Throw_Total_Footer(16)) + CDbl(RSetCNT.Fields("amt").Value), 2)
                                DiscSUM = DiscSUM + RSetCNT.Fields("qty").Value
                                RCMSUM = RCMSUM + RSetCNT.Fields("amt").Value
                            Else
                                s(8) = FormatAmount(RSetCNT.Fields("amt").Value, 2)
                                If Len(Trim(Throw_Total_Footer(8))) = 0 Then Throw_Total_Footer(8) = 0
                                Throw_Total_Footer(8) = FormatAmount(CDbl(Throw_Total_Footer(8)) + CDbl(RSetCNT.Fields("amt").Value), 2)
                                RCMSUM = RCMSUM + RSetCNT.Fields("amt").Value
                            End If
                        ElseIf (RSetCNT.Fields(0).Value = ss1(8)) Then
                            If ReportFilters(3) = "Y" Then
                                s(17) = FormatAmount(RSetCNT.Fields("qty").Value, 2)
                                If Len(Trim(Throw_Total_Footer(17))) = 0 Then Throw_Total_Footer(17) = 0
                                Throw_Total_Footer(17) = FormatAmount(CDbl(Throw_Total_Footer(17)) + CDbl(RSetCNT.Fields("qty").Value), 2)
                                s(18) = FormatAmount(RSetCNT.Fields("amt").Value, 2)
                                If Len(Trim(Throw_Total_Footer(18))) = 0 Then Throw_Total_Footer(18) = 0
                                Throw_Total_Footer(18) = FormatAmount(CDbl(Throw_Total_Footer(18)) + CDbl(RSetCNT.Fields("amt").Value), 2)
                                DiscSUM = DiscSUM + RSetCNT.Fields("qty").Value
                                RCMSUM = RCMSUM + RSetCNT.Fields("amt").Value
                            Else
                                s(9) = FormatAmount(RSetCNT.Fields("amt").Value, 2)
                                If Len(Trim(Throw_Total_Footer(9))) = 0 Then Throw_Total_Footer(9) = 0
                                Throw_Total_Footer(9) = FormatAmount(CDbl(Throw_Total_Footer(9)) + CDbl(RSetCNT.Fields("amt").Value), 2)
                                RCMSUM = RCMSUM + RSetCNT.Fields("amt").Value
                            End If
                        ElseIf (RSetCNT.Fields(0).Value = ss1(9)) Then
                            If ReportFilters(3) = "Y" Then
                                s(19) = FormatAmount(RSetCNT.Fields("qty").Value, 2)
                                If Len(Trim(Throw_Total_Footer(19))) = 0 Then Throw_Total_Footer(19) = 0
                                Throw_Total_Footer(19) = FormatAmount(CDbl(Throw_Total_Footer(19)) + CDbl(RSetCNT.Fields("qty").Value), 2)
                                s(20) = FormatAmount(RSetCNT.Fields("amt").Value, 2)
                                If Len(Trim(Throw_Total_Footer(20))) = 0 Then Throw_Total_Footer(20) = 0
                                Throw_Total_Footer(20) = FormatAmount(CDbl(Throw_Total_Footer(20)) + CDbl(RSetCNT.Fields("amt").Value), 2)
                                DiscSUM = DiscSUM + RSetCNT.Fields("qty").Value
                                RCMSUM = RCMSUM + RSetCNT.Fields("amt").Value
                            Else
                                s(10) = FormatAmount(RSetCNT.Fields("amt").Value, 2)
                                If Len(Trim(Throw_Total_Footer(10))) = 0 Then Throw_Total_Footer(10) = 0
                                Throw_Total_Footer(10) = FormatAmount(CDbl(Throw_Total_Footer(10)) + CDbl(RSetCNT.Fields("amt").Value), 2)
                                RCMSUM = RCMSUM + RSetCNT.Fields("amt").Value
                            End If
                        ElseIf (RSetCNT.Fields(0).Value = ss1(10)) Then
                            If ReportFilters(3) = "Y" Then
                                s(21) = FormatAmount(RSetCNT.Fields("qty").Value, 2)
                                If Len(Trim(Throw_Total_Footer(21))) = 0 Then Throw_Total_Footer(21) = 0
                                Throw_Total_Footer(21) = FormatAmount(CDbl(Throw_Total_Footer(21)) + CDbl(RSetCNT.Fields("qty").Value), 2)
                                s(22) = FormatAmount(RSetCNT.Fields("amt").Value, 2)
                                If Len(Trim(Throw_Total_Footer(22))) = 0 Then Throw_Total_Footer(22) = 0
                                Throw_Total_Footer(22) = FormatAmount(CDbl(Throw_Total_Footer(22)) + CDbl(RSetCNT.Fields("amt").Value), 2)
                                DiscSUM = DiscSUM + RSetCNT.Fields("qty").Value
                                RCMSUM = RCMSUM + RSetCNT.Fields("amt").Value
                            Else
                                s(11) = FormatAmount(RSetCNT.Fields("amt").Value, 2)
                                If Len(Trim(Throw_Total_Footer(11))) = 0 Then Throw_Total_Footer(11) = 0
                                Throw_Total_Footer(11) = FormatAmount(CDbl(Throw_Total_Footer(11)) + CDbl(RSetCNT.Fields("amt").Value), 2)
                                RCMSUM = RCMSUM + RSetCNT.Fields("amt").Value
                            End If
                        ElseIf (RSetCNT.Fields(0).Value = ss1(11)) Then
                            If ReportFilters(3) = "Y" Then
                                s(23) = FormatAmount(RSetCNT.Fields("qty").Value, 2)
                                If Len(Trim(Throw_Total_Footer(23))) = 0 Then Throw_Total_Footer(23) = 0
                                Throw_Total_Footer(23) = FormatAmount(CDbl(Throw_Total_Footer(23)) + CDbl(RSetCNT.Fields("qty").Value), 2)
                                s(24) = FormatAmount(RSetCNT.Fields("amt").Value, 2)
                                If Len(Trim(Throw_Total_Footer(24))) = 0 Then Throw_Total_Footer(24) = 0
                                Throw_Total_Footer(24) = FormatAmount(CDbl(Throw_Total_Footer(24)) + CDbl(RSetCNT.Fields("amt").Value), 2)
                                DiscSUM = DiscSUM + RSetCNT.Fields("qty").Value
                                RCMSUM = RCMSUM + RSetCNT.Fields("amt").Value
                            Else
                                s(12) = FormatAmount(RSetCNT.Fields("amt").Value, 2)
                                If Len(Trim(Throw_Total_Footer(12))) = 0 Then Throw_Total_Footer(12) = 0
                                Throw_Total_Footer(12) = FormatAmount(CDbl(Throw_Total_Footer(12)) + CDbl(RSetCNT.Fields("amt").Value), 2)
                                RCMSUM = RCMSUM + RSetCNT.Fields("amt").Value
                            End If
                        End If
                        ' The total columns are rewritten on every month row from the running
                        ' sums, so after the party's last row they hold the full-year figures.
                        ' Example: amounts of 100 in April and 50 in June give s(26) = 150. The
                        ' footer adds only this row's qty and amt, not the running sum, so each
                        ' month enters the grand total once.
                        If ReportFilters(3) = "Y" Then
                            s(25) = FormatAmount(DiscSUM, 2)
                            If Len(Trim(Throw_Total_Footer(25))) = 0 Then Throw_Total_Footer(25) = 0
                            Throw_Total_Footer(25) = FormatAmount(CDbl(Throw_Total_Footer(25)) + CDbl(RSetCNT.Fields("qty").Value), 2)
                            s(26) = FormatAmount(RCMSUM, 2)
                            If Len(Trim(Throw_Total_Footer(26))) = 0 Then Throw_Total_Footer(26) = 0
                            Throw_Total_Footer(26) = FormatAmount(CDbl(Throw_Total_Footer(26)) + CDbl(RSetCNT.Fields("amt").Value), 2)
                        Else
                            s(13) = FormatAmount(RCMSUM, 2)
                            If Len(Trim(Throw_Total_Footer(13))) = 0 Then Throw_Total_Footer(13) = 0
                            Throw_Total_Footer(13) = FormatAmount(CDbl(Throw_Total_Footer(13)) + CDbl(RSetCNT.Fields("amt").Value), 2)
                        End If
                        ' A new item is built from the whole buffer after every month row, so the
                        ' last one built carries every month read for the party.
                        row = New ListViewItem(s)
                        ' The tag is a semicolon-separated string: "PartyPurchaseTrans" first, the
                        ' party name looked up from partycode second, and ReportFilters(1) eighth.
                        ' The eighth field is written even when ReportFilters(0) is not "Y".
                        row.Tag = "PartyPurchaseTrans;" & MasterData.MasterCode2Name(RSetCNT.Fields("partycode").Value) & ";" & "ALL;" & ";" & ";" & "ONE;" & ";" & ReportFilters(1) & ";" & "Name" & ";" & "Main" & ";" & "Y" & ";" & "Y" & ";"
                        ' Records the party just processed, so the later rows of this party skip
                        ' the reset block.
                        tmpCode1 = RSetCNT.Fields("partycode").Value
                        If tmpCode1 = 999999999999999999 Or tmpCode1 <> RSetCNT.Fields("partycode").Value Then
                            MastList.Items.Add(row)
                        End If
                        RSetCNT.MoveNext()
                    Loop
                    ' The party's item is added here, once all of its month rows have been read
                    ' into it.
                    MastList.Items.Add(row)
                End If
                ' Moves on to the next party, and the progress bar advances on the next pass.
                RSetCNT2.MoveNext()
            Loop
        End If

' Every path ends here: a normal finish, an abort, or the early refresh exit. reportAbort is left
' True, so it has to be set False again before the next build can list any party.
Label1:
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub
End Class
