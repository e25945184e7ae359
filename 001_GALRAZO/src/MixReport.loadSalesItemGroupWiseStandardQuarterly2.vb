' Builds a quarterly sales report for one item group into a ListView, with one row per item,
' optional amount columns and running footer totals. After a reload guard it lays out the columns
' and loads every item whose parent group is the one named in ReportFilters(6). For each item it
' runs a second query over tran2 and sums the monthly rows into four quarters counted from
' AppGlobals.Comp_BooksFrom. Throw_Total_Footer is shared state whose slots line up with the
' column indexes and accumulate across items. Each path through the method, including the early
' exit and an abort, ends at ExitReport.
Imports ADODB

Partial Public Class MixReport

    ''' <summary>
    ''' ReportFilters is read by position: 0 switches the MC filter, 1 holds the MC name, 2 picks
    ''' the amount field, 3 switches the amount columns, and 6 holds the group name. ReportReload is
    ''' ByRef and is set to True below, so the caller's flag records that a load has started.
    ''' </summary>
    Public Sub loadSalesItemGroupWiseStandardQuarterly2(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim Acc_Model As String = DatabaseHandles.ActiveModel
        Dim indexq1 As Long

        ' If RefreshReport is ticked and a load has already happened, nothing is rebuilt. The
        ' method raises the same flags as the normal exit, hides the progress bar and jumps to
        ' ExitReport.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            GoTo ExitReport
        End If
        ReportReload = True

        LableHading.Text = "Item Group Wise Sales (Quarterly)"

        MastList.Items.Clear()
        MastList.Refresh()
        MastList.Columns.Clear()

        Clear_Header(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        Dim A(0 To 12), B(0 To 12) As Object
        Dim i As Integer
        Dim DD As Date
        DD = AppGlobals.Comp_BooksFrom

        ' B(i) holds the month number of the i-th month of the books year. For example, with books
        ' from April, B runs 4,5,6,…,12,1,2,3, so B(0..2) = Apr–Jun is Q1 and B(9..11) = Jan–Mar
        ' is Q4. The twelve consecutive months cover every month number exactly once.
        For i = 0 To 11
            A(i) = Mid(MonthName(Month(DateAdd(DateInterval.Month, i, DD)), False), 1, 3)
            B(i) = Month(DateAdd(DateInterval.Month, i, DD))
        Next i

        ' With ReportFilters(3) = "Y" the columns are 0 item, 1 unit, then qty/amount pairs at
        ' 2–3, 4–5, 6–7 and 8–9, with totals at 10–11. Otherwise they are 0 item, 1 unit, quarter
        ' quantities at 2–5 and the total at 6. ARR and Throw_Total_Footer use these same indexes.
        MastList.Columns.Add("Item Details", 330, HorizontalAlignment.Left)
        MastList.Columns.Add("Unit", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("Q1 Qty.", 100, HorizontalAlignment.Right)
        If ReportFilters(3) = "Y" Then
            MastList.Columns.Add("Amt.", 100, HorizontalAlignment.Right)
        End If
        MastList.Columns.Add("Q2 Qty.", 100, HorizontalAlignment.Right)
        If ReportFilters(3) = "Y" Then
            MastList.Columns.Add("Amt.", 100, HorizontalAlignment.Right)
        End If
        MastList.Columns.Add("Q3 Qty.", 100, HorizontalAlignment.Right)
        If ReportFilters(3) = "Y" Then
            MastList.Columns.Add("Amt.", 100, HorizontalAlignment.Right)
        End If
        MastList.Columns.Add("Q4 Qty.", 100, HorizontalAlignment.Right)
        If ReportFilters(3) = "Y" Then
            MastList.Columns.Add("Amt.", 100, HorizontalAlignment.Right)
        End If
        MastList.Columns.Add("Total Qty.", 100, HorizontalAlignment.Right)
        If ReportFilters(3) = "Y" Then
            MastList.Columns.Add("Total Amt ", 100, HorizontalAlignment.Right)
        End If

        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True

        fillistviewcolumns("SalesItemGroupWiseStandardQuarterly2", MastList)

        Dim ARR(0 To 12) As String
        Dim Show_ItemGrp As New ListViewItem
        Dim rs As Recordset

        Clear_Header(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        ' "N" in ReportFilters(0) means no MC filter. Any other value shows the MC name from
        ' ReportFilters(1), and that name also restricts the transaction query below when the
        ' value is "Y".
        If ReportFilters(0) = "N" Then
            Lbl_Header2.Text = "Group Name : " & ReportFilters(6) & " , All MC "
        Else
            Lbl_Header2.Text = "Group Name : " & ReportFilters(6) & " , MC : " & ReportFilters(1)
        End If
        Lbl_Header5.Text = "Selected"

        ' The group name is turned into a code before it goes into the SQL. Items come back
        ' ordered by name, which becomes the row order of the report.
        Dim qry As String = "select code, name from master1 where mastertype=6 and parentgrp=" & MasterData.MasterName2Code(ReportFilters(6), 5, 0) & " order by name"
        rs = New ADODB.Recordset
        rs = QueryExecutor.RunSqlQueryReturn(qry, 1)

        indexq1 = 1
        Do While Not rs.EOF

            qry = "select * from ( select "

            ' The two branches differ only in the DatePart interval syntax. The first omits the
            ' "month" alias, which does no harm because the month is always read by position as
            ' RS1(0).
            If Acc_Model = "Acc_Model" Then
                qry = qry & " DatePart('m',dated)"
            Else
                qry = qry & " DatePart(M,dated) as month"
            End If
            ' Grouping by month, item, unit, series and voucher gives one row per voucher per
            ' month. qty, amt and taxableamt are sums within that row.
            qry = qry & " ,mastercode1,sum(v145) as qty,sum(v146) as altqty ,sum(v147) as subqty,seriescode,vchcode,vchtype,sum(v151) as amt,sum(v3) as taxableamt "
            qry = qry & " , (select name from master1 where code=tran2.mastercode1) as itemname"
            qry = qry & " , (select name from master1 where code=tran2.v4) as mainunit "
            qry = qry & " , (select name from master1 where code in  (select v4 from master1 where code=tran2.mastercode1)) as altunit "
            qry = qry & " , (select name from master1 where code in  (select v8 from master1 where code=tran2.mastercode1)) as subunit "
            qry = qry & " from tran2"
            ' Only tran2 rows with vchtype 9 or 3 and trantype 1 are taken. The item code from the
            ' outer recordset is concatenated straight into the IN list.
            qry = qry & " where vchtype in(9,3)  and trantype=1 and mastercode1 in (" & rs("code").Value & ") "
            ' Applied only for "Y". The MC name is resolved to a code with the same lookup helper
            ' as the group, using category 11.
            If ReportFilters(0) = "Y" Then
                qry = qry & " and mastercode2 in (" & MasterData.MasterName2Code(ReportFilters(1), 11, 0) & ")"
            End If

            If Acc_Model = "Acc_Model" Then
                qry = qry & " group by DatePart('m',dated) ,mastercode1 ,v4 ,seriescode,vchcode,vchtype "
            Else
                qry = qry & " group by DatePart(M,dated) ,mastercode1 ,v4,seriescode,vchcode,vchtype "
            End If

            qry = qry & " ) as v order by mastercode1 "

            Dim RS1 As Recordset
            RS1 = New ADODB.Recordset
            RS1 = QueryExecutor.RunSqlQueryReturn(qry, 1)

            ' These accumulators are declared with initializers inside the outer loop, so they
            ' restart at their initial values for every item.
            Dim tmp_Itemname As String = ""
            Dim tmp_mastercode1 As Long = 999999999999999999
            Dim tmp_mastercode2 As Object = ""
            Dim GrpwiseQty_Q1 As Double = 0.0
            Dim GrpwiseQty_Q2 As Double = 0.0
            Dim GrpwiseQty_Q3 As Double = 0.0
            Dim GrpwiseQty_Q4 As Double = 0.0
            Dim GrpwiseAmount_Q1 As Double = 0.0
            Dim GrpwiseAmount_Q2 As Double = 0.0
            Dim GrpwiseAmount_Q3 As Double = 0.0
            Dim GrpwiseAmount_Q4 As Double = 0.0
            Dim Grp_TotalQty As Double = 0.0
            Dim Grp_TotalAmount As Double = 0.0

            Dim UnitName As String = ""

            ' The progress counter restarts for each item, so the bar fills once per item rather
            ' than once for the whole report.
            indexq1 = 1
            If RS1.RecordCount <> 0 Then
                Do While Not RS1.EOF
                    ' The abort flag is checked on every transaction row. RS1 is closed here
                    ' because the jump skips the RS1.Close further down.
                    If AppGlobals.reportAbort = True Then
                        RS1.Close()
                        GoTo ExitReport
                    End If
                    ' For example, with 40 rows, the 10th row sets the bar to (10/40)*100 = 25.
                    PrgressBar.Value = (indexq1 / RS1.RecordCount) * 100
                    indexq1 = indexq1 + 1

                    ' This is overwritten on every row, so the unit shown for the item is the main
                    ' unit of the last row read.
                    UnitName = RS1!mainunit.Value
                    ' "N" sums amt (v151); any other value sums taxableamt (v3).
                    If ReportFilters(2) = "N" Then
                        ' Quarters are matched by month number only, so a date's year does not
                        ' change its quarter. Every month number appears in B, so each row lands
                        ' in exactly one quarter.
                        If RS1(0).Value = B(0) Or RS1(0).Value = B(1) Or RS1(0).Value = B(2) Then
                            ' Quantity is negated. The amount takes the opposite sign of the
                            ' stored qty: a row with qty -10 and amt 500 adds +10 qty and +500
                            ' amount. A row with qty 4 and amt 200 adds -4 and -200. A qty of 0
                            ' falls to the Else branch and negates the amount.
                            GrpwiseQty_Q1 = GrpwiseQty_Q1 + (RS1("qty").Value * -1)
                            Grp_TotalQty = Grp_TotalQty + (RS1("qty").Value * -1)
                            If RS1("qty").Value < 0 Then
                                GrpwiseAmount_Q1 = GrpwiseAmount_Q1 + (RS1("amt").Value)
                                Grp_TotalAmount = Grp_TotalAmount + (RS1("amt").Value)
                            Else
                                GrpwiseAmount_Q1 = GrpwiseAmount_Q1 + (RS1("amt").Value * -1)
                                Grp_TotalAmount = Grp_TotalAmount + (RS1("amt").Value * -1)
                            End If
                        ElseIf RS1(0).Value = B(3) Or RS1(0).Value = B(4) Or RS1(0).Value = B(5) Then
                            GrpwiseQty_Q2 = GrpwiseQty_Q2 + (RS1("qty").Value * -1)
                            Grp_TotalQty = Grp_TotalQty + (RS1("qty").Value * -1)
                            If RS1("qty").Value < 0 Then
                                GrpwiseAmount_Q2 = GrpwiseAmount_Q2 + (RS1("amt").Value)
                                Grp_TotalAmount = Grp_TotalAmount + (RS1("amt").Value)
                            Else
                                GrpwiseAmount_Q2 = GrpwiseAmount_Q2 + (RS1("amt").Value * -1)
                                Grp_TotalAmount = Grp_TotalAmount + (RS1("amt").Value * -1)
                            End If
                        ElseIf RS1(0).Value = B(6) Or RS1(0).Value = B(7) Or RS1(0).Value = B(8) Then
                            GrpwiseQty_Q3 = GrpwiseQty_Q3 + (RS1("qty").Value * -1)
                            Grp_TotalQty = Grp_TotalQty + (RS1("qty").Value * -1)
                            If RS1("qty").Value < 0 Then
                                GrpwiseAmount_Q3 = GrpwiseAmount_Q3 + (RS1("amt").Value)
                                Grp_TotalAmount = Grp_TotalAmount + (RS1("amt").Value)
                            Else
                                GrpwiseAmount_Q3 = GrpwiseAmount_Q3 + (RS1("amt").Value * -1)
                                Grp_TotalAmount = Grp_TotalAmount + (RS1("amt").Value * -1)
                            End If
                        ElseIf RS1(0).Value = B(9) Or RS1(0).Value = B(10) Or RS1(0).Value = B(11) Then
                            GrpwiseQty_Q4 = GrpwiseQty_Q4 + (RS1("qty").Value * -1)
                            Grp_TotalQty = Grp_TotalQty + (RS1("qty").Value * -1)
                            If RS1("qty").Value < 0 Then
                                GrpwiseAmount_Q4 = GrpwiseAmount_Q4 + (RS1("amt").Value)
                                Grp_TotalAmount = Grp_TotalAmount + (RS1("amt").Value)
                            Else
                                GrpwiseAmount_Q4 = GrpwiseAmount_Q4 + (RS1("amt").Value * -1)
                                Grp_TotalAmount = Grp_TotalAmount + (RS1("amt").Value * -1)
                            End If
                        End If
                    Else
                        ' This branch mirrors the one above, with taxableamt in place of amt.
                        If RS1(0).Value = B(0) Or RS1(0).Value = B(1) Or RS1(0).Value = B(2) Then
                            GrpwiseQty_Q1 = GrpwiseQty_Q1 + (RS1("qty").Value * -1)
                            Grp_TotalQty = Grp_TotalQty + (RS1("qty").Value * -1)
                            If RS1("qty").Value < 0 Then
                                GrpwiseAmount_Q1 = GrpwiseAmount_Q1 + (RS1("taxableamt").Value)
                                Grp_TotalAmount = Grp_TotalAmount + (RS1("taxableamt").Value)
                            Else
                                GrpwiseAmount_Q1 = GrpwiseAmount_Q1 + (RS1("taxableamt").Value * -1)
                                Grp_TotalAmount = Grp_TotalAmount + (RS1("taxableamt").Value * -1)
                            End If
                        ElseIf RS1(0).Value = B(3) Or RS1(0).Value = B(4) Or RS1(0).Value = B(5) Then
                            GrpwiseQty_Q2 = GrpwiseQty_Q2 + (RS1("qty").Value * -1)
                            Grp_TotalQty = Grp_TotalQty + (RS1("qty").Value * -1)
                            If RS1("qty").Value < 0 Then
                                GrpwiseAmount_Q2 = GrpwiseAmount_Q2 + (RS1("taxableamt").Value)
                                Grp_TotalAmount = Grp_TotalAmount + (RS1("taxableamt").Value)
                            Else
                                GrpwiseAmount_Q2 = GrpwiseAmount_Q2 + (RS1("taxableamt").Value * -1)
                                Grp_TotalAmount = Grp_TotalAmount + (RS1("taxableamt").Value * -1)
                            End If
                        ElseIf RS1(0).Value = B(6) Or RS1(0).Value = B(7) Or RS1(0).Value = B(8) Then
                            GrpwiseQty_Q3 = GrpwiseQty_Q3 + (RS1("qty").Value * -1)
                            Grp_TotalQty = Grp_TotalQty + (RS1("qty").Value * -1)
                            If RS1("qty").Value < 0 Then
                                GrpwiseAmount_Q3 = GrpwiseAmount_Q3 + (RS1("taxableamt").Value)
                                Grp_TotalAmount = Grp_TotalAmount + (RS1("taxableamt").Value)
                            Else
                                GrpwiseAmount_Q3 = GrpwiseAmount_Q3 + (RS1("taxableamt").Value * -1)
                                Grp_TotalAmount = Grp_TotalAmount + (RS1("taxableamt").Value * -1)
                            End If
                        ElseIf RS1(0).Value = B(9) Or RS1(0).Value = B(10) Or RS1(0).Value = B(11) Then
                            GrpwiseQty_Q4 = GrpwiseQty_Q4 + (RS1("qty").Value * -1)
                            Grp_TotalQty = Grp_TotalQty + (RS1("qty").Value * -1)
                            If RS1("qty").Value < 0 Then
                                GrpwiseAmount_Q4 = GrpwiseAmount_Q4 + (RS1("taxableamt").Value)
                                Grp_TotalAmount = Grp_TotalAmount + (RS1("taxableamt").Value)
                            Else
                                GrpwiseAmount_Q4 = GrpwiseAmount_Q4 + (RS1("taxableamt").Value * -1)
                                Grp_TotalAmount = Grp_TotalAmount + (RS1("taxableamt").Value * -1)
                            End If
                        End If
                    End If
                    RS1.MoveNext()
                Loop

                ' ReDim gives a fresh, empty 13-slot array, so cells left unset for this item stay
                ' blank instead of carrying the previous item's values.
                ReDim ARR(12)

                ' tmp_mastercode1 is re-initialised to the sentinel for each item by its
                ' declaration, so this compares the item code against that sentinel. The
                ' assignment after the row is built is therefore never read on a later item.
                If tmp_mastercode1 <> rs!code.Value Then
                    ARR(0) = rs!name.Value
                    ARR(1) = UnitName
                End If

                ' Each footer slot is a formatted string. A blank slot is first set to 0, then
                ' parsed with CDbl, increased by this item's value and reformatted. For example, a
                ' slot of "150.00" plus 25 becomes "175.00". A quarter whose sum is 0 leaves both
                ' its cell and its footer slot untouched.
                If ReportFilters(3) = "Y" Then
                    If GrpwiseQty_Q1 <> 0 Then
                        ARR(2) = FormatAmount(GrpwiseQty_Q1, 2)
                        If Len(Trim(Throw_Total_Footer(2))) = 0 Then
                            Throw_Total_Footer(2) = 0
                        End If
                        Throw_Total_Footer(2) = FormatAmount((CDbl(Throw_Total_Footer(2)) + GrpwiseQty_Q1), 2)
                    End If

                    If GrpwiseAmount_Q1 <> 0 Then
                        ARR(3) = FormatAmount(GrpwiseAmount_Q1, 2)
                        If Len(Trim(Throw_Total_Footer(3))) = 0 Then
                            Throw_Total_Footer(3) = 0
                        End If
                        Throw_Total_Footer(3) = FormatAmount((CDbl(Throw_Total_Footer(3)) + GrpwiseAmount_Q1), 2)
                    End If

                    If GrpwiseQty_Q2 <> 0 Then
                        ARR(4) = FormatAmount(GrpwiseQty_Q2, 2)
                        If Len(Trim(Throw_Total_Footer(4))) = 0 Then
                            Throw_Total_Footer(4) = 0
                        End If
                        Throw_Total_Footer(4) = FormatAmount((CDbl(Throw_Total_Footer(4)) + GrpwiseQty_Q2), 2)
                    End If

                    If GrpwiseAmount_Q2 <> 0 Then
                        ARR(5) = FormatAmount(GrpwiseAmount_Q2, 2)
                        If Len(Trim(Throw_Total_Footer(5))) = 0 Then
                            Throw_Total_Footer(5) = 0
                        End If
                        Throw_Total_Footer(5) = FormatAmount((CDbl(Throw_Total_Footer(5)) + GrpwiseAmount_Q2), 2)
                    End If

                    If GrpwiseQty_Q3 <> 0 Then
                        ARR(6) = FormatAmount(GrpwiseQty_Q3, 2)
                        If Len(Trim(Throw_Total_Footer(6))) = 0 Then
                            Throw_Total_Footer(6) = 0
                        End If
                        Throw_Total_Footer(6) = FormatAmount((CDbl(Throw_Total_Footer(6)) + GrpwiseQty_Q3), 2)
                    End If

                    If GrpwiseAmount_Q3 <> 0 Then
                        ARR(7) = FormatAmount(GrpwiseAmount_Q3, 2)
                        If Len(Trim(Throw_Total_Footer(7))) = 0 Then
                            Throw_Total_Footer(7) = 0
                        End If
                        Throw_Total_Footer(7) = FormatAmount((CDbl(Throw_Total_Footer(7)) + GrpwiseAmount_Q3), 2)
                    End If

                    If GrpwiseQty_Q4 <> 0 Then
                        ARR(8) = FormatAmount(GrpwiseQty_Q4, 2)
                        If Len(Trim(Throw_Total_Footer(8))) = 0 Then
                            Throw_Total_Footer(8) = 0
                        End If
                        Throw_Total_Footer(8) = FormatAmount((CDbl(Throw_Total_Footer(8)) + GrpwiseQty_Q4), 2)
                    End If

                    If GrpwiseAmount_Q4 <> 0 Then
                        ARR(9) = FormatAmount(GrpwiseAmount_Q4, 2)
                        If Len(Trim(Throw_Total_Footer(9))) = 0 Then
                            Throw_Total_Footer(9) = 0
                        End If
                        Throw_Total_Footer(9) = FormatAmount((CDbl(Throw_Total_Footer(9)) + GrpwiseAmount_Q4), 2)
                    End If

                    ' Unlike the quarter cells, the total cells are written even when zero, so
                    ' every listed item shows a total.
                    ARR(10) = FormatAmount(Grp_TotalQty, 2)
                    If Len(Trim(Throw_Total_Footer(10))) = 0 Then
                        Throw_Total_Footer(10) = 0
                    End If
                    Throw_Total_Footer(10) = FormatAmount((CDbl(Throw_Total_Footer(10)) + Grp_TotalQty), 2)

                    ARR(11) = FormatAmount(Grp_TotalAmount, 2)
                    If Len(Trim(Throw_Total_Footer(11))) = 0 Then
                        Throw_Total_Footer(11) = 0
                    End If
                    Throw_Total_Footer(11) = FormatAmount((CDbl(Throw_Total_Footer(11)) + Grp_TotalAmount), 2)

                ElseIf ReportFilters(3) = "N" Then

                    ' Without amount columns the quarter quantities move down to indexes 2–5 and
                    ' the total to 6. A ReportFilters(3) value that is neither "Y" nor "N" fills
                    ' no figures at all, only name and unit.
                    If GrpwiseQty_Q1 <> 0 Then
                        ARR(2) = FormatAmount(GrpwiseQty_Q1, 2)
                        If Len(Trim(Throw_Total_Footer(2))) = 0 Then
                            Throw_Total_Footer(2) = 0
                        End If
                        Throw_Total_Footer(2) = FormatAmount((CDbl(Throw_Total_Footer(2)) + GrpwiseQty_Q1), 2)
                    End If

                    If GrpwiseQty_Q2 <> 0 Then
                        ARR(3) = FormatAmount(GrpwiseQty_Q2, 2)
                        If Len(Trim(Throw_Total_Footer(3))) = 0 Then
                            Throw_Total_Footer(3) = 0
                        End If
                        Throw_Total_Footer(3) = FormatAmount((CDbl(Throw_Total_Footer(3)) + GrpwiseQty_Q2), 2)
                    End If

                    If GrpwiseQty_Q3 <> 0 Then
                        ARR(4) = FormatAmount(GrpwiseQty_Q3, 2)
                        If Len(Trim(Throw_Total_Footer(4))) = 0 Then
                            Throw_Total_Footer(4) = 0
                        End If
                        Throw_Total_Footer(4) = FormatAmount((CDbl(Throw_Total_Footer(4)) + GrpwiseQty_Q3), 2)
                    End If

                    If GrpwiseQty_Q4 <> 0 Then
                        ARR(5) = FormatAmount(GrpwiseQty_Q4, 2)
                        If Len(Trim(Throw_Total_Footer(5))) = 0 Then
                            Throw_Total_Footer(5) = 0
                        End If
                        Throw_Total_Footer(5) = FormatAmount((CDbl(Throw_Total_Footer(5)) + GrpwiseQty_Q4), 2)
                    End If
                    ARR(6) = FormatAmount(Grp_TotalQty, 2)
                    If Len(Trim(Throw_Total_Footer(6))) = 0 Then
                        Throw_Total_Footer(6) = 0
                    End If
                    Throw_Total_Footer(6) = FormatAmount((CDbl(Throw_Total_Footer(6)) + Grp_TotalQty), 2)
                End If

                Show_ItemGrp = New ListViewItem(ARR)
                ' The Tag is a semicolon-separated string starting with "itemSaleTrans", the item
                ' name and "ALL". It is followed by fixed markers plus ReportFilters(1) and
                ' ReportFilters(2) at fixed positions.
                Show_ItemGrp.Tag = "itemSaleTrans;" & MasterData.MasterCode2Name(rs!code.Value) & ";ALL;" & ";" & ";ONE;" & ReportFilters(1) & ";;" & "NAME" & ";" & "Main" & ";" & "Y" & ";" & "Y" & ";" & ReportFilters(2) & ";"
                ' Every filter from index 3 onward is appended in order, each followed by ";".
                ' This means the Tag's field count grows with the size of ReportFilters.
                For tmp_cnt As Integer = 3 To ReportFilters.Count - 1
                    Show_ItemGrp.Tag = Show_ItemGrp.Tag & ReportFilters(tmp_cnt) & ";"
                Next

                tmp_mastercode1 = rs!code.Value

                ' Rows are added only inside the RecordCount check, so items with no matching
                ' transactions do not appear in the list.
                MastList.Items.Add(Show_ItemGrp)
            End If
            ' RS1 is closed after each item whether or not it produced a row.
            RS1.Close()

            rs.MoveNext()
        Loop

ExitReport:
        ' On the early reload exit, rs has not been assigned yet. The IsNot Nothing test lets this
        ' cleanup run in that case too, and the State test avoids closing a recordset that is not
        ' open.
        If rs IsNot Nothing AndAlso rs.State = ObjectStateEnum.adStateOpen Then
            rs.Close()
        End If
        ' These flags and the hidden progress bar are set the same way on every path through here.
        ' DoEvents lets the form repaint before control returns.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()

    End Sub

End Class
