' Fills a ListView with a monthly purchase report for the items under one item group: one row per
' item, one quantity column (plus an optional amount column) for each of twelve months starting at
' the books-start month, and a total. Item codes come from an outer master1 recordset, and for
' each item a second query on tran2 returns its purchase totals grouped by month. The per-item
' rows are folded into month accumulators and a string array, which become a single ListViewItem
' once that item's rows are used up. The method shares the reportAbort and tmpentercnt flags and
' reads Comp_BooksFrom; ReportReload is set here so that the next call with RefreshReport checked
' only ends the run.
Imports ADODB

Partial Public Class MixReport

    ''' <summary>
    ''' ReportFilters is read by position: (0) "Y" adds the MC filter, (1) MC name, (2) "ALL" or
    ''' "GROUP" for the header text, (3) group name used to pick items, (5) "Y" adds amount columns.
    ''' ReportReload is ByRef, so the caller sees the change made below.
    ''' </summary>
    Public Sub loadPurchaseItemGroupWiseStandardMonthly2(ByRef LableHading As System.Windows.Forms.Label, ByRef PrgressBar As System.Windows.Forms.ProgressBar, ByRef MastList As System.Windows.Forms.ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim ExecuteQuery As GALRAZO.ExecuteQuery = AppGlobals.QueryExecutor
        Dim MasterService As GALRAZO.MasterService = AppGlobals.MasterData
        Dim DataBaseModel As String = DatabaseHandles.ActiveModel
        Dim bki As Long
        Dim tmpstr As String
        Dim MastItem As ListViewItem
        Dim Drop1 As Recordset

        ' When refresh is checked and a load has already happened, the method builds nothing and
        ' goes straight to the shared cleanup, which stops any running load and hides the progress
        ' bar.
        If RefreshReport.Checked And ReportReload = True Then
            tmpentercnt = True
            reportAbort = True
            PrgressBar.Visible = False
            System.Windows.Forms.Application.DoEvents()
            GoTo afterall
        Else
            ReportReload = True
        End If

        LableHading.Text = "Purchase Item Group Wise Standard Monthly"

        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()

        MultiLingualColumnHeadingsReportLC6(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        ' Both arrays have 13 slots, but only indexes 0 to 11 are filled. MortyVal holds the
        ' calendar month number that each report column stands for.
        Dim MText(12), MortyVal(12) As Object
        Dim Ir As Integer
        Dim CFrom As Date

        CFrom = Comp_BooksFrom

        ' Columns start at the books-start month and wrap across the year end. For example, with
        ' books starting 1 April, Ir = 0 gives "Apr" and 4, and Ir = 9 gives "Jan" and 1.
        For Ir = 0 To 11
            MText(Ir) = Mid(MonthName(Month(DateAdd(DateInterval.Month, Ir, CFrom))), 1, 3)
            MortyVal(Ir) = Month(DateAdd(DateInterval.Month, Ir, CFrom))
        Next Ir

        ' Column layout is the name column, then Qty and an optional Amount for each month, then
        ' Total Qty and an optional Amount. That gives 14 columns without amounts and 27 with
        ' amounts, matching the MItem positions filled below.
        MastList.Columns.Add("Item Group Name", 180, HorizontalAlignment.Left)
        MastList.Columns.Add(MText(0) & " Qty.", 70, HorizontalAlignment.Right)
        If ReportFilters(5) = "Y" Then MastList.Columns.Add(" Amount ", 70, HorizontalAlignment.Right)
        MastList.Columns.Add(MText(1) & " Qty.", 70, HorizontalAlignment.Right)
        If ReportFilters(5) = "Y" Then MastList.Columns.Add(" Amount ", 70, HorizontalAlignment.Right)
        MastList.Columns.Add(MText(2) & " Qty.", 70, HorizontalAlignment.Right)
        If ReportFilters(5) = "Y" Then MastList.Columns.Add(" Amount ", 70, HorizontalAlignment.Right)
        MastList.Columns.Add(MText(3) & " Qty.", 70, HorizontalAlignment.Right)
        If ReportFilters(5) = "Y" Then MastList.Columns.Add(" Amount ", 70, HorizontalAlignment.Right)
        MastList.Columns.Add(MText(4) & " Qty.", 70, HorizontalAlignment.Right)
        If ReportFilters(5) = "Y" Then MastList.Columns.Add(" Amount ", 70, HorizontalAlignment.Right)
        MastList.Columns.Add(MText(5) & " Qty.", 70, HorizontalAlignment.Right)
        If ReportFilters(5) = "Y" Then MastList.Columns.Add(" Amount ", 70, HorizontalAlignment.Right)
        MastList.Columns.Add(MText(6) & " Qty.", 70, HorizontalAlignment.Right)
        If ReportFilters(5) = "Y" Then MastList.Columns.Add(" Amount ", 70, HorizontalAlignment.Right)
        MastList.Columns.Add(MText(7) & " Qty.", 70, HorizontalAlignment.Right)
        If ReportFilters(5) = "Y" Then MastList.Columns.Add(" Amount ", 70, HorizontalAlignment.Right)
        MastList.Columns.Add(MText(8) & " Qty.", 70, HorizontalAlignment.Right)
        If ReportFilters(5) = "Y" Then MastList.Columns.Add(" Amount ", 70, HorizontalAlignment.Right)
        MastList.Columns.Add(MText(9) & " Qty.", 70, HorizontalAlignment.Right)
        If ReportFilters(5) = "Y" Then MastList.Columns.Add(" Amount ", 70, HorizontalAlignment.Right)
        MastList.Columns.Add(MText(10) & " Qty.", 70, HorizontalAlignment.Right)
        If ReportFilters(5) = "Y" Then MastList.Columns.Add(" Amount ", 70, HorizontalAlignment.Right)
        MastList.Columns.Add(MText(11) & " Qty.", 70, HorizontalAlignment.Right)
        If ReportFilters(5) = "Y" Then MastList.Columns.Add(" Amount ", 70, HorizontalAlignment.Right)

        MastList.Columns.Add("Total Qty.", 70, HorizontalAlignment.Right)
        If ReportFilters(5) = "Y" Then MastList.Columns.Add(" Amount ", 70, HorizontalAlignment.Right)

        MastList.View = View.Details
        MastList.GridLines() = True
        MastList.FullRowSelect() = True
        ' The width profile is looked up by this report's key after all columns exist, so the
        ' column count must not change after this call.
        ApplyListColumnWidths("PurchaseItemGroupWiseStandardMonthly2", MastList)

        ' MItem slot layout: 0 is the item name, 2k+1 and 2k+2 are the quantity and amount for
        ' month column k, and 25 and 26 are the totals. For example, month column 3 uses slots 7
        ' and 8.
        Dim MItem(100) As String
        MastItem = New ListViewItem
        MultiLingualColumnHeadingsReportLC6(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        ' ReportFilters(2) only changes the header text. The item list below comes from
        ' ReportFilters(3) in both modes.
        If ReportFilters(2) = "ALL" Then
            Lbl_Header4.Text = "ALL Groups , MC : " & ReportFilters(1)
        ElseIf ReportFilters(2) = "GROUP" Then
            Lbl_Header4.Text = "Group Name : " & ReportFilters(3) & " MC : " & ReportFilters(1)
        End If
        Lbl_Header5.Text = "Selected"

        ' Selects the items (master type 6) whose parent is the group named in ReportFilters(3).
        ' The name is first turned into a code through master type 5.
        tmpstr = "select code, name from master1 where mastertype=6 and parentgrp=" & MasterService.MasterName2Code(ReportFilters(3), 5) & ""

        Drop1 = New ADODB.Recordset

        Drop1 = ExecuteQuery.RunSqlQueryReturn(tmpstr, 1)

        bki = 1

        Dim tstr As String
        Dim CurrentTotalQty, CurrentTotalAmount As Double
        ' These accumulators are per item. They are reset when the first row of a new item
        ' arrives.
        Dim MonthQty(11), MonthAmt(11) As Double

        While Not Drop1.EOF

            ' The inner query sums purchase rows for one item per month. The outer select lets the
            ' qty <> 0 filter refer to the computed alias.
            tstr = "select * from ( select "
            ' Access and the other database model need different DatePart syntax. In the Access
            ' branch the month column has no alias, which is why the loop reads it as Fields(0)
            ' rather than by name.
            If DataBaseModel = "Acc_Model" Then
                tstr = tstr & " DatePart('m',dated)"
            Else
                tstr = tstr & " DatePart(M,dated) as month"
            End If

            ' Only qty and amt are used below. The unit and alternate-quantity columns are fetched
            ' but not read.
            tstr = tstr & ",mastercode1,sum(v145) as qty,sum(v146) as altqty ,sum(v147) as subqty,sum(v151) as amt"
            tstr = tstr & " , (select name from master1 where code=tran2.mastercode1) as itemname"
            tstr = tstr & " , (select name from master1 where code=tran2.v4) as mainunit "
            tstr = tstr & " , (select name from master1 where code in  (select v4 from master1 where code=tran2.mastercode1)) as altunit "
            tstr = tstr & " , (select name from master1 where code in  (select v8 from master1 where code=tran2.mastercode1)) as subunit "
            tstr = tstr & " from tran2"

            ' The query has no date range, so rows from the same calendar month in different years
            ' land in the same column.
            tstr = tstr & " where vchtype=2 and trantype=1 and mastercode1 in (" & Drop1.Fields("code").Value & ")  "
            ' The MC name is resolved through master type 11 and applied to mastercode2 only when
            ' ReportFilters(0) is "Y".
            If ReportFilters(0) = "Y" Then tstr = tstr & " and mastercode2 in (" & MasterService.MasterName2Code(ReportFilters(1), 11) & ")"

            ' Grouping also by v4 can return several rows for one month of one item, one per unit.
            ' This is why the month totals below are added with += instead of assigned.
            If DataBaseModel = "Acc_Model" Then
                tstr = tstr & " group by DatePart('m',dated) ,mastercode1 ,v4 "
            Else
                tstr = tstr & " group by DatePart(M,dated) ,mastercode1 ,v4 "
            End If
            tstr = tstr & " ) as v where v.qty <> 0  order by itemname "

            Dim BSDrop As New ADODB.Recordset
            BSDrop = ExecuteQuery.RunSqlQueryReturn(tstr, 1)
            ' The progress counter restarts for every item, so the bar shows progress through the
            ' current item's rows, not through the whole report.
            bki = 1

            Dim MText2 As String = ""

            ' This Dim is inside the outer loop, so its initializer runs again for each item. The
            ' sentinel marks that no row of this item has been handled yet.
            Dim dropc2 As Long = 999999999999999999

            ' An item with no non-zero purchase rows produces no list row. This check also keeps
            ' the progress division below from dividing by zero.
            If BSDrop.RecordCount > 0 Then
                While BSDrop.EOF = False
                    ' Rows are read only while reportAbort is False. This method itself only ever
                    ' sets it to True.
                    If reportAbort = True Then GoTo afterall
                    ' With 4 rows, the bar shows 25, 50, 75 and 100 as bki moves from 1 to 4.
                    PrgressBar.Value = (bki / BSDrop.RecordCount) * 100
                    bki += 1

                    ' True on the first row of an item, because the sentinel is still set. This is
                    ' where the row buffers are reset.
                    If dropc2 = 999999999999999999 Or dropc2 <> Drop1.Fields("code").Value Then

                        If dropc2 = 999999999999999999 Then
                        Else
                            MastList.Items.Add(MastItem)
                        End If

                        ' Resets the string slots 0 to 40, which covers every slot (0 to 26) that
                        ' this report writes.
                        MItem(0) = "" : MItem(1) = "" : MItem(2) = "" : MItem(3) = "" : MItem(4) = "" : MItem(5) = "" : MItem(6) = "" : MItem(7) = "" : MItem(8) = "" : MItem(9) = "" : MItem(10) = "" : MItem(11) = ""
                        MItem(12) = "" : MItem(13) = "" : MItem(14) = "" : MItem(15) = "" : MItem(16) = "" : MItem(17) = "" : MItem(18) = "" : MItem(19) = "" : MItem(20) = "" : MItem(21) = "" : MItem(22) = "" : MItem(23) = ""
                        MItem(24) = "" : MItem(25) = "" : MItem(26) = "" : MItem(27) = "" : MItem(28) = "" : MItem(29) = "" : MItem(30) = "" : MItem(31) = "" : MItem(32) = "" : MItem(33) = "" : MItem(34) = "" : MItem(35) = "" : MItem(36) = "" : MItem(37) = "" : MItem(38) = "" : MItem(39) = ""
                        MItem(31) = "" : MItem(32) = "" : MItem(33) = "" : MItem(34) = "" : MItem(35) = "" : MItem(36) = "" : MItem(37) = "" : MItem(38) = "" : MItem(39) = "" : MItem(40) = ""

                        CurrentTotalQty = 0
                        CurrentTotalAmount = 0
                        Array.Clear(MonthQty, 0, 12) : Array.Clear(MonthAmt, 0, 12)
                    End If

                    If dropc2 <> Drop1.Fields("code").Value Then
                        MItem(0) = Drop1.Fields("name").Value
                    End If

                    ' The month number from the query is matched against the twelve column months.
                    ' A row whose month matches none of them still updates the totals below,
                    ' because those are rewritten from the running sums.
                    If BSDrop.Fields(0).Value = MortyVal(0) Then
                        ' Running month quantity and running total grow together, so the Total
                        ' column always equals the sum of the month columns shown. For example, 5
                        ' in Apr plus 3 in May gives a total of 8.
                        MonthQty(0) += BSDrop.Fields("qty").Value : MItem(1) = ToDecimal(MonthQty(0), 2) : CurrentTotalQty += BSDrop.Fields("qty").Value
                        If ReportFilters(5) = "Y" Then
                            MonthAmt(0) += BSDrop.Fields("amt").Value : MItem(2) = ToDecimal(MonthAmt(0), 2) : CurrentTotalAmount += BSDrop.Fields("amt").Value
                        End If

                    ElseIf BSDrop.Fields(0).Value = MortyVal(1) Then
                        MonthQty(1) += BSDrop.Fields("qty").Value : MItem(3) = ToDecimal(MonthQty(1), 2) : CurrentTotalQty += BSDrop.Fields("qty").Value
                        If ReportFilters(5) = "Y" Then
                            MonthAmt(1) += BSDrop.Fields("amt").Value : MItem(4) = ToDecimal(MonthAmt(1), 2) : CurrentTotalAmount += BSDrop.Fields("amt").Value
                        End If

                    ElseIf BSDrop.Fields(0).Value = MortyVal(2) Then
                        MonthQty(2) += BSDrop.Fields("qty").Value : MItem(5) = ToDecimal(MonthQty(2), 2) : CurrentTotalQty += BSDrop.Fields("qty").Value
                        If ReportFilters(5) = "Y" Then
                            MonthAmt(2) += BSDrop.Fields("amt").Value : MItem(6) = ToDecimal(MonthAmt(2), 2) : CurrentTotalAmount += BSDrop.Fields("amt").Value
                        End If

                    ElseIf BSDrop.Fields(0).Value = MortyVal(3) Then
                        MonthQty(3) += BSDrop.Fields("qty").Value : MItem(7) = ToDecimal(MonthQty(3), 2) : CurrentTotalQty += BSDrop.Fields("qty").Value
                        If ReportFilters(5) = "Y" Then
                            MonthAmt(3) += BSDrop.Fields("amt").Value : MItem(8) = ToDecimal(MonthAmt(3), 2) : CurrentTotalAmount += BSDrop.Fields("amt").Value
                        End If

                    ElseIf BSDrop.Fields(0).Value = MortyVal(4) Then
                        MonthQty(4) += BSDrop.Fields("qty").Value : MItem(9) = ToDecimal(MonthQty(4), 2) : CurrentTotalQty += BSDrop.Fields("qty").Value
                        If ReportFilters(5) = "Y" Then
                            MonthAmt(4) += BSDrop.Fields("amt").Value : MItem(10) = ToDecimal(MonthAmt(4), 2) : CurrentTotalAmount += BSDrop.Fields("amt").Value
                        End If

                    ElseIf BSDrop.Fields(0).Value = MortyVal(5) Then
                        MonthQty(5) += BSDrop.Fields("qty").Value : MItem(11) = ToDecimal(MonthQty(5), 2) : CurrentTotalQty += BSDrop.Fields("qty").Value
                        If ReportFilters(5) = "Y" Then
                            MonthAmt(5) += BSDrop.Fields("amt").Value : MItem(12) = ToDecimal(MonthAmt(5), 2) : CurrentTotalAmount += BSDrop.Fields("amt").Value
                        End If

                    ElseIf BSDrop.Fields(0).Value = MortyVal(6) Then
                        MonthQty(6) += BSDrop.Fields("qty").Value : MItem(13) = ToDecimal(MonthQty(6), 2) : CurrentTotalQty += BSDrop.Fields("qty").Value
                        If ReportFilters(5) = "Y" Then
                            MonthAmt(6) += BSDrop.Fields("amt").Value : MItem(14) = ToDecimal(MonthAmt(6), 2) : CurrentTotalAmount += BSDrop.Fields("amt").Value
                        End If

                    ElseIf BSDrop.Fields(0).Value = MortyVal(7) Then
                        MonthQty(7) += BSDrop.Fields("qty").Value : MItem(15) = ToDecimal(MonthQty(7), 2) : CurrentTotalQty += BSDrop.Fields("qty").Value
                        If ReportFilters(5) = "Y" Then
                            MonthAmt(7) += BSDrop.Fields("amt").Value : MItem(16) = ToDecimal(MonthAmt(7), 2) : CurrentTotalAmount += BSDrop.Fields("amt").Value
                        End If

                    ElseIf BSDrop.Fields(0).Value = MortyVal(8) Then
                        MonthQty(8) += BSDrop.Fields("qty").Value : MItem(17) = ToDecimal(MonthQty(8), 2) : CurrentTotalQty += BSDrop.Fields("qty").Value
                        If ReportFilters(5) = "Y" Then
                            MonthAmt(8) += BSDrop.Fields("amt").Value : MItem(18) = ToDecimal(MonthAmt(8), 2) : CurrentTotalAmount += BSDrop.Fields("amt").Value
                        End If

                    ElseIf BSDrop.Fields(0).Value = MortyVal(9) Then
                        MonthQty(9) += BSDrop.Fields("qty").Value : MItem(19) = ToDecimal(MonthQty(9), 2) : CurrentTotalQty += BSDrop.Fields("qty").Value
                        If ReportFilters(5) = "Y" Then
                            MonthAmt(9) += BSDrop.Fields("amt").Value : MItem(20) = ToDecimal(MonthAmt(9), 2) : CurrentTotalAmount += BSDrop.Fields("amt").Value
                        End If

                    ElseIf BSDrop.Fields(0).Value = MortyVal(10) Then
                        MonthQty(10) += BSDrop.Fields("qty").Value : MItem(21) = ToDecimal(MonthQty(10), 2) : CurrentTotalQty += BSDrop.Fields("qty").Value
                        If ReportFilters(5) = "Y" Then
                            MonthAmt(10) += BSDrop.Fields("amt").Value : MItem(22) = ToDecimal(MonthAmt(10), 2) : CurrentTotalAmount += BSDrop.Fields("amt").Value
                        End If

                    ElseIf BSDrop.Fields(0).Value = MortyVal(11) Then
                        MonthQty(11) += BSDrop.Fields("qty").Value : MItem(23) = ToDecimal(MonthQty(11), 2) : CurrentTotalQty += BSDrop.Fields("qty").Value
                        If ReportFilters(5) = "Y" Then
                            MonthAmt(11) += BSDrop.Fields("amt").Value : MItem(24) = ToDecimal(MonthAmt(11), 2) : CurrentTotalAmount += BSDrop.Fields("amt").Value
                        End If

                    End If

                    ' The totals are rewritten after every row, so the buffer holds current totals
                    ' whenever the loop stops.
                    MItem(25) = ToDecimal(CurrentTotalQty, 2)
                    If ReportFilters(5) = "Y" Then MItem(26) = ToDecimal(CurrentTotalAmount, 2)

                    ' MItem is not cleared between rows of one item. The item built from its last
                    ' month group holds every month and is added once, after the loop.
                    If ReportFilters(5) = "Y" Then
                        MastItem = New ListViewItem(MItem)
                    Else
                        ' Without amounts, only the name, the odd quantity slots and slot 25 are
                        ' copied, giving exactly the 14 columns built above.
                        MastItem = New ListViewItem(New String() {MItem(0), MItem(1), MItem(3), MItem(5), MItem(7), MItem(9), MItem(11), MItem(13), MItem(15), MItem(17), MItem(19), MItem(21), MItem(23), MItem(25)})
                    End If

                    ' The Tag is a semicolon-separated string that starts with "ItemPurchaseTrans"
                    ' and holds the item name, the MC name and the amount flag (twice). Its
                    ' positions must be kept if other code splits it.
                    MastItem.Tag = "ItemPurchaseTrans;" & MasterService.MasterCode2Name(Drop1.Fields("code").Value) & ";ALL;" & ";" & ";ONE;" & ReportFilters(1) & ";" & "NAME" & ";" & "MAIN" & ";" & ReportFilters(5) & ";" & ReportFilters(5) & ";"

                    ' Records the current item so that later rows of the same item skip the buffer
                    ' reset above.
                    dropc2 = Drop1.Fields("code").Value

                    If dropc2 = 999999999999999999 Or dropc2 <> Drop1.Fields("code").Value Then
                        MastList.Items.Add(MastItem)
                    End If

                    BSDrop.MoveNext()

                End While
                ' Adds the single row for this item, built from its last month row, after the
                ' inner loop ends.
                MastList.Items.Add(MastItem)
            End If
            ' Moves to the next item of the group. The inner query and its buffers are rebuilt for
            ' it.
            Drop1.MoveNext()
        End While

' Every path ends here: a normal finish, a refresh request, or an abort. It sets both shared
' flags, hides the progress bar and lets pending UI messages run.
afterall:
        tmpentercnt = True
        reportAbort = True
        PrgressBar.Visible = False
        System.Windows.Forms.Application.DoEvents()
    End Sub

End Class
