' Builds a monthly item-group sales grid in a ListView, with one row per item group taken from
' master1 (mastertype 5). It shows twelve month columns, starting at the company's books-from
' month, followed by a total column, and each of these gets a paired amount column when
' ReportFilters(5) is "Y". For every group it runs one query against tran2 that returns that
' group's sales lines grouped by month. It sorts those rows into twelve quantity and twelve amount
' accumulators by matching the month number, then writes the formatted cells and adds them to
' running footer totals held in Throw_Total_Footer. The AppGlobals flags tmpentercnt and
' reportAbort are shared with the rest of the report code and decide whether a run is skipped or
' stopped part way.
Partial Public Class SaleAnalysRepModule
    ''' <summary>
    ''' ReportFilters is read by position. Index 0 turns on the filter by the name in 1, index 2 is
    ''' "ALL" or "GROUP" with the group name in 3, index 4 keeps groups whose query returns no rows,
    ''' index 5 adds the amount columns, and indexes 6 and 7 are only passed on in each row's Tag.
    ''' ReportReload and Throw_Total_Footer are ByRef, so the caller sees the reload flag set and
    ''' the footer array replaced at the end.
    ''' </summary>
    Public Sub loadSalesItemGroupWiseStandardMonthly(ByRef LableHading As System.Windows.Forms.Label, ByRef PrgressBar As System.Windows.Forms.ProgressBar, ByRef MastList As System.Windows.Forms.ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim tmpcntr As Long

        ' When the refresh box is ticked and an earlier call has already set ReportReload, the
        ' grid is left as it is. The flags are raised, the bar is hidden and the method returns
        ' without querying. Any other call falls through, sets ReportReload and rebuilds the grid
        ' from scratch.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            System.Windows.Forms.Application.DoEvents()
            Exit Sub
        End If

        ' Setting the flag here means a later call made while the refresh box is ticked takes the
        ' early return above instead of rebuilding.
        ReportReload = True

        LableHading.Text = "Item Group Wise Sales (Monthly)"

        ' Both items and columns are cleared because the column layout built below depends on
        ' ReportFilters(5), and it can differ from the layout last shown in the same list.
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()
        ResetLables3(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        '---------- Branch Permission Check -------------'
        Dim GrDbName As String = ""
        ' GrDbName is appended as a SQL fragment to every per-group transaction query. With "ALL"
        ' it stays empty and no series restriction applies. "ONE" and "GROUP" differ only in the
        ' flag passed to BranchSeriesCodes, and any other group value also leaves the fragment
        ' empty.
        If AppGlobals.ReportBranchName <> "ALL" Then
            If AppGlobals.ReportBranchGroup = "ONE" Then
                GrDbName = GrDbName & " and seriescode in (" & BranchSeriesCodes(AppGlobals.ReportBranchName, False) & " ) "
            ElseIf AppGlobals.ReportBranchGroup = "GROUP" Then
                GrDbName = GrDbName & " and seriescode in (" & BranchSeriesCodes(AppGlobals.ReportBranchName, True) & " ) "
            End If
        End If

        ' M1 holds three-letter month captions for the headers, and M2 holds the month numbers
        ' that are matched against the query's month column. Both run in year order from
        ' Comp_BooksFrom, and only indexes 0 to 11 are filled.
        Dim M1(12), M2(12) As Object
        Dim ITRcRd As System.DateTime

        ITRcRd = AppGlobals.Comp_BooksFrom
        For cntr As Integer = 0 To 11
            ' For example, with books starting on an April date, cntr 0 gives "Apr" and 4, cntr 8
            ' gives "Dec" and 12, and cntr 9 wraps to "Jan" and 1, ending at "Mar" and 3 for cntr
            ' 11. The False argument asks MonthName for the full name, which Mid then cuts to
            ' three letters.
            M1(cntr) = Mid(MonthName(Month(DateAdd(DateInterval.Month, cntr, ITRcRd)), False), 1, 3)
            M2(cntr) = Month(DateAdd(DateInterval.Month, cntr, ITRcRd))
        Next

        ' The column order here must match the order in which Back_Details is filled below,
        ' because each ListViewItem places array elements into columns by position. The order is
        ' name, then each month's quantity and optional amount, then the totals, which gives 27
        ' columns with amounts and 14 without.
        MastList.Columns.Add("Item Group Name", 180, HorizontalAlignment.Left)

        MastList.Columns.Add(M1(0) & " Qty.", 70, HorizontalAlignment.Right)
        If ReportFilters(5) = "Y" Then
            MastList.Columns.Add(" Amount ", 70, HorizontalAlignment.Right)
        End If

        MastList.Columns.Add(M1(1) & " Qty.", 70, HorizontalAlignment.Right)
        If ReportFilters(5) = "Y" Then
            MastList.Columns.Add(" Amount ", 70, HorizontalAlignment.Right)
        End If

        MastList.Columns.Add(M1(2) & " Qty.", 70, HorizontalAlignment.Right)
        If ReportFilters(5) = "Y" Then
            MastList.Columns.Add(" Amount ", 70, HorizontalAlignment.Right)
        End If


        MastList.Columns.Add(M1(3) & " Qty.", 70, HorizontalAlignment.Right)
        If ReportFilters(5) = "Y" Then
            MastList.Columns.Add(" Amount ", 70, HorizontalAlignment.Right)
        End If


        MastList.Columns.Add(M1(4) & " Qty.", 70, HorizontalAlignment.Right)
        If ReportFilters(5) = "Y" Then
            MastList.Columns.Add(" Amount ", 70, HorizontalAlignment.Right)
        End If

        MastList.Columns.Add(M1(5) & " Qty.", 70, HorizontalAlignment.Right)
        If ReportFilters(5) = "Y" Then
            MastList.Columns.Add(" Amount ", 70, HorizontalAlignment.Right)
        End If

        MastList.Columns.Add(M1(6) & " Qty.", 70, HorizontalAlignment.Right)
        If ReportFilters(5) = "Y" Then
            MastList.Columns.Add(" Amount ", 70, HorizontalAlignment.Right)
        End If

        MastList.Columns.Add(M1(7) & " Qty.", 70, HorizontalAlignment.Right)
        If ReportFilters(5) = "Y" Then
            MastList.Columns.Add(" Amount ", 70, HorizontalAlignment.Right)
        End If

        MastList.Columns.Add(M1(8) & " Qty.", 70, HorizontalAlignment.Right)
        If ReportFilters(5) = "Y" Then
            MastList.Columns.Add(" Amount ", 70, HorizontalAlignment.Right)
        End If

        MastList.Columns.Add(M1(9) & " Qty.", 70, HorizontalAlignment.Right)
        If ReportFilters(5) = "Y" Then
            MastList.Columns.Add(" Amount ", 70, HorizontalAlignment.Right)
        End If

        MastList.Columns.Add(M1(10) & " Qty.", 70, HorizontalAlignment.Right)
        If ReportFilters(5) = "Y" Then
            MastList.Columns.Add(" Amount ", 70, HorizontalAlignment.Right)
        End If

        MastList.Columns.Add(M1(11) & " Qty.", 70, HorizontalAlignment.Right)
        If ReportFilters(5) = "Y" Then
            MastList.Columns.Add(" Amount ", 70, HorizontalAlignment.Right)
        End If

        ' The total columns come last, so their index in Back_Details is the one reached after all
        ' twelve months have been written.
        MastList.Columns.Add("Total Qty.", 70, HorizontalAlignment.Right)
        If ReportFilters(5) = "Y" Then
            MastList.Columns.Add("Total Amount ", 70, HorizontalAlignment.Right)
        End If

        ' These calls run only once every column exists. The grid is then switched to details view
        ' with grid lines and whole-row selection.
        FitWindowsCol(MastList)
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        BottomStatus("SalesItemGroupWiseStandardMonthly", MastList)

        ' Back_Details is one buffer reused for every row. Its 101 slots leave room well beyond
        ' the 27 cells used, and the unused tail stays blank.
        Dim Back_Details(100) As String
        Dim OneData As New ListViewItem

        Dim Code As String
        ' BeginUpdate suspends list repainting while rows are added. Every exit after this point,
        ' including the abort branch inside the loop, calls EndUpdate to resume it.
        MastList.BeginUpdate()
        ResetLables3(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        ' The fourth header line shows which groups are covered and the ReportFilters(1) value
        ' beside "MC :". When ReportFilters(2) is neither value, the label keeps whatever
        ' ResetLables3 left in it.
        If ReportFilters(2) = "ALL" Then
            Lbl_Header4.Text = "ALL Groups , MC : " & ReportFilters(1)
        ElseIf ReportFilters(2) = "GROUP" Then
            Lbl_Header4.Text = "Group Name : " & ReportFilters(3) & " MC : " & ReportFilters(1)
        End If
        Lbl_Header5.Text = "Monthly"

        ' The outer recordset lists the groups to report. For "ALL" it holds every mastertype 5
        ' record; for "GROUP" it holds only the one whose code MasterName2Code returns for the
        ' name in ReportFilters(3).
        If ReportFilters(2) = "ALL" Then
            Code = "select code , name from master1 where mastertype=5"
        ElseIf ReportFilters(2) = "GROUP" Then
            Code = "select code , name from master1 where mastertype=5 and code = " & MasterData.MasterName2Code(ReportFilters(3), 5, 0) & ""
        End If

        Dim TmpRs As New ADODB.Recordset
        TmpRs = QueryExecutor.RunSqlQueryReturn(Code, 1)

        ' tmpcntr starts at 1 so the bar reaches 100 on the last group. For example, with 4 groups
        ' the successive passes show 25, 50, 75 and 100.
        tmpcntr = 1
        Dim TmpCnt As Integer = 0
        Dim CnTotEntered As Boolean = False
        While Not TmpRs.EOF
            ' reportAbort is checked once per group. When it is set, the list is unfrozen and the
            ' bar hidden, and the rows already added stay on screen without FooterTotal being
            ' called.
            If AppGlobals.reportAbort Then
                MastList.EndUpdate()
                PrgressBar.Visible = False
                Exit Sub
            End If
            PrgressBar.Value = tmpcntr / TmpRs.RecordCount * 100
            tmpcntr = tmpcntr + 1

            ' Each group gets its own query. An inner select groups tran2 lines by month, v4,
            ' voucher type, voucher and item, and the outer select keeps only the grouped rows
            ' whose summed qty is not zero.
            Dim SqlStr As String = "select * from ( select "
            ' The Company_Model test chooses between two DatePart spellings, a quoted 'm' or a
            ' bare M. The month is later read by position as Fields(0), so either branch works
            ' whether or not the column is aliased m1.
            If Company_Model = "Acc_Model" Then
                SqlStr = SqlStr + " DatePart('m',dated) "
            Else
                SqlStr = SqlStr + " DatePart(M,dated) as m1 "
            End If
            ' amt is a correlated subquery that sums actualamt in GSTSummary for the same voucher
            ' and item. Because vchcode and mastercode1 are in the GROUP BY, each inner row
            ' carries the total for its own voucher and item.
            SqlStr = SqlStr + " ,sum(v145) as qty,sum(v146) as altqty ,sum(v147) as subqty,vchtype,sum(v3) as taxableamt, (select sum(actualamt) from GSTSummary as g where g.vchcode=tran2.vchcode and g.itemcode=tran2.mastercode1) as amt"
            SqlStr = SqlStr + " from tran2"
            ' Lines are limited to vchtype 9 or 3, trantype 1, items whose parentgrp is the
            ' current group's code, and the branch series held in GrDbName.
            SqlStr = SqlStr + " where vchtype in(9,3)  " & GrDbName & " and trantype=1 and mastercode1 in (select code from master1 where parentgrp = " & TmpRs.Fields("code").Value & ")  "
            ' With ReportFilters(0) set to "Y", mastercode2 must equal the code that
            ' MasterName2Code returns for ReportFilters(1) under master type 11.
            If ReportFilters(0) = "Y" Then
                SqlStr = SqlStr & " and mastercode2 in (" & MasterData.MasterName2Code(ReportFilters(1), 11, 0) & ")"
            End If
            If Company_Model = "Acc_Model" Then
                SqlStr = SqlStr + " group by DatePart('m',dated) ,v4,vchtype,vchcode,mastercode1  "
            Else
                SqlStr = SqlStr + " group by DatePart(M,dated),v4,vchtype,vchcode,mastercode1  "
            End If

            ' Closing the derived table as v lets the zero-quantity test apply to the already
            ' summed qty rather than to single tran2 lines.
            SqlStr = SqlStr & ") as v where v.qty <> 0 "
            Dim TmpRs1 As New ADODB.Recordset
            TmpRs1 = QueryExecutor.RunSqlQueryReturn(SqlStr, 1)
            ' The accumulators are declared inside the loop, so they restart at zero for every
            ' group.
            Dim ITtlQty1 As Double = 0
            Dim ITtlQty2 As Double = 0
            Dim ITtlQty3 As Double = 0
            Dim ITtlQty4 As Double = 0
            Dim ITtlQty5 As Double = 0
            Dim ITtlQty6 As Double = 0
            Dim ITtlQty7 As Double = 0
            Dim ITtlQty8 As Double = 0
            Dim ITtlQty9 As Double = 0
            Dim ITtlQty10 As Double = 0
            Dim ITtlQty11 As Double = 0
            Dim ITtlQty12 As Double = 0
            Dim ITtlVal1 As Double = 0
            Dim ITtlVal2 As Double = 0
            Dim ITtlVal3 As Double = 0
            Dim ITtlVal4 As Double = 0
            Dim ITtlVal5 As Double = 0
            Dim ITtlVal6 As Double = 0
            Dim ITtlVal7 As Double = 0
            Dim ITtlVal8 As Double = 0
            Dim ITtlVal9 As Double = 0
            Dim ITtlVal10 As Double = 0
            Dim ITtlVal11 As Double = 0
            Dim ITtlVal12 As Double = 0
            ' ITtlQty and ITtlVal sum the raw query values, without rounding and without negation.
            ' They are negated only when the total cells are written further down.
            Dim ITtlQty As Double = 0
            Dim ITtlVal As Double = 0

            ' A group with no rows skips the month sorting entirely, and CnTotEntered then decides
            ' whether it still gets a row.
            If TmpRs1.RecordCount > 0 Then
                While Not TmpRs1.EOF
                    Dim IValue As Object = 0
                    ' The month number from Fields(0) is compared with M2 in year order. For
                    ' example, a row for month 5 lands in index 1 when books start in April. A
                    ' month that matches no M2 entry adds nothing.
                    Select Case TmpRs1.Fields(0).Value
                        Case M2(0)
                            ' Each row's qty is negated and passed through MaxDWNumFormat with the
                            ' quantity decimals before it is added. For example, a row with qty -3
                            ' adds 3 to this month.
                            ITtlQty1 = ITtlQty1 + MaxDWNumFormat(TmpRs1.Fields("qty").Value * -1, InventorySettings.QtyDecimal)
                            ' The grand total takes the raw qty, so a -3 here only becomes +3 when
                            ' the total cell is written.
                            ITtlQty = ITtlQty + TmpRs1.Fields("qty").Value
                            ' Amounts are accumulated only when amount columns exist; otherwise
                            ' the monthly and total amounts stay at zero.
                            If ReportFilters(5) = "Y" Then
                                ITtlVal1 = ITtlVal1 + MaxDWNumFormat(TmpRs1.Fields("amt").Value * -1, DefaultInfoSettings.CurrencyDecimalPlace)
                                ITtlVal = ITtlVal + TmpRs1.Fields("amt").Value
                            End If
                        ' Each remaining month follows the same pattern, adding to its own pair of
                        ' accumulators and to the shared grand totals.
                        Case M2(1)
                            ITtlQty2 = ITtlQty2 + MaxDWNumFormat(TmpRs1.Fields("qty").Value * -1, InventorySettings.QtyDecimal)
                            ITtlQty = ITtlQty + TmpRs1.Fields("qty").Value
                            If ReportFilters(5) = "Y" Then
                                ITtlVal2 = ITtlVal2 + MaxDWNumFormat(TmpRs1.Fields("amt").Value * -1, DefaultInfoSettings.CurrencyDecimalPlace)
                                ITtlVal = ITtlVal + TmpRs1.Fields("amt").Value
                            End If
                        Case M2(2)
                            ITtlQty3 = ITtlQty3 + MaxDWNumFormat(TmpRs1.Fields("qty").Value * -1, InventorySettings.QtyDecimal)
                            ITtlQty = ITtlQty + TmpRs1.Fields("qty").Value
                            If ReportFilters(5) = "Y" Then
                                ITtlVal3 = ITtlVal3 + MaxDWNumFormat(TmpRs1.Fields("amt").Value * -1, DefaultInfoSettings.CurrencyDecimalPlace)
                                ITtlVal = ITtlVal + TmpRs1.Fields("amt").Value
                            End If
                        Case M2(3)
                            ITtlQty4 = ITtlQty4 + MaxDWNumFormat(TmpRs1.Fields("qty").Value * -1, InventorySettings.QtyDecimal)
                            ITtlQty = ITtlQty + TmpRs1.Fields("qty").Value
                            If ReportFilters(5) = "Y" Then
                                ITtlVal4 = ITtlVal4 + MaxDWNumFormat(TmpRs1.Fields("amt").Value * -1, DefaultInfoSettings.CurrencyDecimalPlace)
                                ITtlVal = ITtlVal + TmpRs1.Fields("amt").Value
                            End If
                        Case M2(4)
                            ITtlQty5 = ITtlQty5 + MaxDWNumFormat(TmpRs1.Fields("qty").Value * -1, InventorySettings.QtyDecimal)
                            ITtlQty = ITtlQty + TmpRs1.Fields("qty").Value
                            If ReportFilters(5) = "Y" Then
                                ITtlVal5 = ITtlVal5 + MaxDWNumFormat(TmpRs1.Fields("amt").Value * -1, DefaultInfoSettings.CurrencyDecimalPlace)
                                ITtlVal = ITtlVal + TmpRs1.Fields("amt").Value
                            End If
                        Case M2(5)
                            ITtlQty6 = ITtlQty6 + MaxDWNumFormat(TmpRs1.Fields("qty").Value * -1, InventorySettings.QtyDecimal)
                            ITtlQty = ITtlQty + TmpRs1.Fields("qty").Value
                            If ReportFilters(5) = "Y" Then
                                ITtlVal6 = ITtlVal6 + MaxDWNumFormat(TmpRs1.Fields("amt").Value * -1, DefaultInfoSettings.CurrencyDecimalPlace)
                                ITtlVal = ITtlVal + TmpRs1.Fields("amt").Value
                            End If
                        Case M2(6)
                            ITtlQty7 = ITtlQty7 + MaxDWNumFormat(TmpRs1.Fields("qty").Value * -1, InventorySettings.QtyDecimal)
                            ITtlQty = ITtlQty + TmpRs1.Fields("qty").Value
                            If ReportFilters(5) = "Y" Then
                                ITtlVal7 = ITtlVal7 + MaxDWNumFormat(TmpRs1.Fields("amt").Value * -1, DefaultInfoSettings.CurrencyDecimalPlace)
                                ITtlVal = ITtlVal + TmpRs1.Fields("amt").Value
                            End If
                        Case M2(7)
                            ITtlQty8 = ITtlQty8 + MaxDWNumFormat(TmpRs1.Fields("qty").Value * -1, InventorySettings.QtyDecimal)
                            ITtlQty = ITtlQty + TmpRs1.Fields("qty").Value
                            If ReportFilters(5) = "Y" Then
                                ITtlVal8 = ITtlVal8 + MaxDWNumFormat(TmpRs1.Fields("amt").Value * -1, DefaultInfoSettings.CurrencyDecimalPlace)
                                ITtlVal = ITtlVal + TmpRs1.Fields("amt").Value
                            End If
                        Case M2(8)
                            ITtlQty9 = ITtlQty9 + MaxDWNumFormat(TmpRs1.Fields("qty").Value * -1, InventorySettings.QtyDecimal)
                            ITtlQty = ITtlQty + TmpRs1.Fields("qty").Value
                            If ReportFilters(5) = "Y" Then
                                ITtlVal9 = ITtlVal9 + MaxDWNumFormat(TmpRs1.Fields("amt").Value * -1, DefaultInfoSettings.CurrencyDecimalPlace)
                                ITtlVal = ITtlVal + TmpRs1.Fields("amt").Value
                            End If
                        Case M2(9)
                            ITtlQty10 = ITtlQty10 + MaxDWNumFormat(TmpRs1.Fields("qty").Value * -1, InventorySettings.QtyDecimal)
                            ITtlQty = ITtlQty + TmpRs1.Fields("qty").Value
                            If ReportFilters(5) = "Y" Then
                                ITtlVal10 = ITtlVal10 + MaxDWNumFormat(TmpRs1.Fields("amt").Value * -1, DefaultInfoSettings.CurrencyDecimalPlace)
                                ITtlVal = ITtlVal + TmpRs1.Fields("amt").Value
                            End If
                        Case M2(10)
                            ITtlQty11 = ITtlQty11 + MaxDWNumFormat(TmpRs1.Fields("qty").Value * -1, InventorySettings.QtyDecimal)
                            ITtlQty = ITtlQty + TmpRs1.Fields("qty").Value
                            If ReportFilters(5) = "Y" Then
                                ITtlVal11 = ITtlVal11 + MaxDWNumFormat(TmpRs1.Fields("amt").Value * -1, DefaultInfoSettings.CurrencyDecimalPlace)
                                ITtlVal = ITtlVal + TmpRs1.Fields("amt").Value
                            End If
                        Case M2(11)
                            ITtlQty12 = ITtlQty12 + MaxDWNumFormat(TmpRs1.Fields("qty").Value * -1, InventorySettings.QtyDecimal)
                            ITtlQty = ITtlQty + TmpRs1.Fields("qty").Value
                            If ReportFilters(5) = "Y" Then
                                ITtlVal12 = ITtlVal12 + MaxDWNumFormat(TmpRs1.Fields("amt").Value * -1, DefaultInfoSettings.CurrencyDecimalPlace)
                                ITtlVal = ITtlVal + TmpRs1.Fields("amt").Value
                            End If
                    End Select
                    TmpRs1.MoveNext()
                End While
                ' Any fetched row marks the group for output, even if none of its months matched
                ' an M2 entry.
                CnTotEntered = True
            Else
                CnTotEntered = False
                ' A group whose query returns nothing is still listed when ReportFilters(4) is
                ' "Y". Its month cells are blank and its total cells show a formatted zero.
                If ReportFilters(4) = "Y" Then
                    CnTotEntered = True
                End If
            End If

            ' The buffer is blanked before each group so that cells from the previous row never
            ' carry over into this one. Slots 0 to 40 cover every cell the report can use.
            Back_Details(0) = ""
            Back_Details(1) = ""
            Back_Details(2) = ""
            Back_Details(3) = ""
            Back_Details(4) = ""
            Back_Details(5) = ""
            Back_Details(6) = ""
            Back_Details(7) = ""
            Back_Details(8) = ""
            Back_Details(9) = ""
            Back_Details(10) = ""
            Back_Details(11) = ""
            Back_Details(12) = ""
            Back_Details(13) = ""
            Back_Details(14) = ""
            Back_Details(15) = ""
            Back_Details(16) = ""
            Back_Details(17) = ""
            Back_Details(18) = ""
            Back_Details(19) = ""
            Back_Details(20) = ""
            Back_Details(21) = ""
            Back_Details(22) = ""
            Back_Details(23) = ""
            Back_Details(24) = ""
            Back_Details(25) = ""
            Back_Details(26) = ""
            Back_Details(27) = ""
            Back_Details(28) = ""
            Back_Details(29) = ""
            Back_Details(30) = ""
            Back_Details(31) = ""
            Back_Details(32) = ""
            Back_Details(33) = ""
            Back_Details(34) = ""
            Back_Details(35) = ""
            Back_Details(36) = ""
            Back_Details(37) = ""
            Back_Details(38) = ""
            Back_Details(39) = ""
            Back_Details(31) = ""
            Back_Details(32) = ""
            Back_Details(33) = ""
            Back_Details(34) = ""
            Back_Details(35) = ""
            Back_Details(36) = ""
            Back_Details(37) = ""
            Back_Details(38) = ""
            Back_Details(39) = ""
            Back_Details(40) = ""

            ' TmpCnt is both the Back_Details index and the Throw_Total_Footer index, so each
            ' cell's value is added to the footer entry for the same column. It moves past an
            ' amount slot only when ReportFilters(5) is "Y", which matches the header layout built
            ' earlier.
            TmpCnt = 0
            If CnTotEntered = True Then
                ' Column 0 holds the group name from the outer recordset.
                Back_Details(TmpCnt) = TmpRs.Fields("name").Value
                TmpCnt = TmpCnt + 1
                ' A zero month shows as a blank cell rather than 0, but its zero value is still
                ' added into the footer.
                If ITtlQty1 <> 0 Then
                    Back_Details(TmpCnt) = MaxDWNumFormat(ITtlQty1, InventorySettings.QtyDecimal)
                Else
                    Back_Details(TmpCnt) = ""
                End If
                ' A blank footer entry is set to 0 first so that the addition below is numeric for
                ' the first group. Later groups then add onto the running value; for example,
                ' after groups with 5 and 7 in this column, the entry holds 12.
                If Len(Trim(Throw_Total_Footer(TmpCnt))) = 0 Then
                    Throw_Total_Footer(TmpCnt) = 0
                End If
                Throw_Total_Footer(TmpCnt) = MaxDWNumFormat(Throw_Total_Footer(TmpCnt) + ITtlQty1, InventorySettings.QtyDecimal)

                TmpCnt = TmpCnt + 1
                ' When amounts are on, the amount cell sits at the index right after the month's
                ' quantity.
                If ReportFilters(5) = "Y" Then
                    If ITtlVal1 <> 0 Then
                        Back_Details(TmpCnt) = MaxDWNumFormat(ITtlVal1, 2)
                    Else
                        Back_Details(TmpCnt) = ""
                    End If
                    If Len(Trim(Throw_Total_Footer(TmpCnt))) = 0 Then
                        Throw_Total_Footer(TmpCnt) = 0
                    End If
                    Throw_Total_Footer(TmpCnt) = MaxDWNumFormat(Throw_Total_Footer(TmpCnt) + ITtlVal1, 2)
                    TmpCnt = TmpCnt + 1
                End If

                ' From the second month onward, the quantity cells and their footers are formatted
                ' with a fixed 2 decimals. The first month and the total cells use QtyDecimal.
                If ITtlQty2 <> 0 Then
                    Back_Details(TmpCnt) = MaxDWNumFormat(ITtlQty2, 2)
                Else
                    Back_Details(TmpCnt) = ""
                End If
                If Len(Trim(Throw_Total_Footer(TmpCnt))) = 0 Then
                    Throw_Total_Footer(TmpCnt) = 0
                End If
                Throw_Total_Footer(TmpCnt) = MaxDWNumFormat(Throw_Total_Footer(TmpCnt) + ITtlQty2, 2)
                TmpCnt = TmpCnt + 1
                If ReportFilters(5) = "Y" Then
                    If ITtlVal2 <> 0 Then
                        Back_Details(TmpCnt) = MaxDWNumFormat(ITtlVal2, 2)
                    Else
                        Back_Details(TmpCnt) = ""
                    End If
                    If Len(Trim(Throw_Total_Footer(TmpCnt))) = 0 Then
                        Throw_Total_Footer(TmpCnt) = 0
                    End If
                    Throw_Total_Footer(TmpCnt) = MaxDWNumFormat(Throw_Total_Footer(TmpCnt) + ITtlVal2, 2)
                    TmpCnt = TmpCnt + 1
                End If

                If ITtlQty3 <> 0 Then
                    Back_Details(TmpCnt) = MaxDWNumFormat(ITtlQty3, 2)
                Else
                    Back_Details(TmpCnt) = ""
                End If
                If Len(Trim(Throw_Total_Footer(TmpCnt))) = 0 Then
                    Throw_Total_Footer(TmpCnt) = 0
                End If
                Throw_Total_Footer(TmpCnt) = MaxDWNumFormat(Throw_Total_Footer(TmpCnt) + ITtlQty3, 2)
                TmpCnt = TmpCnt + 1
                If ReportFilters(5) = "Y" Then
                    If ITtlVal3 <> 0 Then
                        Back_Details(TmpCnt) = MaxDWNumFormat(ITtlVal3, 2)
                    Else
                        Back_Details(TmpCnt) = ""
                    End If
                    If Len(Trim(Throw_Total_Footer(TmpCnt))) = 0 Then
                        Throw_Total_Footer(TmpCnt) = 0
                    End If
                    Throw_Total_Footer(TmpCnt) = MaxDWNumFormat(Throw_Total_Footer(TmpCnt) + ITtlVal3, 2)
                    TmpCnt = TmpCnt + 1
                End If

                If ITtlQty4 <> 0 Then
                    Back_Details(TmpCnt) = MaxDWNumFormat(ITtlQty4, 2)
                Else
                    Back_Details(TmpCnt) = ""
                End If
                If Len(Trim(Throw_Total_Footer(TmpCnt))) = 0 Then
                    Throw_Total_Footer(TmpCnt) = 0
                End If
                Throw_Total_Footer(TmpCnt) = MaxDWNumFormat(Throw_Total_Footer(TmpCnt) + ITtlQty4, 2)
                TmpCnt = TmpCnt + 1
                If ReportFilters(5) = "Y" Then
                    If ITtlVal4 <> 0 Then
                        Back_Details(TmpCnt) = MaxDWNumFormat(ITtlVal4, 2)
                    Else
                        Back_Details(TmpCnt) = ""
                    End If
                    If Len(Trim(Throw_Total_Footer(TmpCnt))) = 0 Then
                        Throw_Total_Footer(TmpCnt) = 0
                    End If
                    Throw_Total_Footer(TmpCnt) = MaxDWNumFormat(Throw_Total_Footer(TmpCnt) + ITtlVal4, 2)
                    TmpCnt = TmpCnt + 1
                End If

                If ITtlQty5 <> 0 Then
                    Back_Details(TmpCnt) = MaxDWNumFormat(ITtlQty5, 2)
                Else
                    Back_Details(TmpCnt) = ""
                End If
                If Len(Trim(Throw_Total_Footer(TmpCnt))) = 0 Then
                    Throw_Total_Footer(TmpCnt) = 0
                End If
                Throw_Total_Footer(TmpCnt) = MaxDWNumFormat(Throw_Total_Footer(TmpCnt) + ITtlQty5, 2)
                TmpCnt = TmpCnt + 1
                If ReportFilters(5) = "Y" Then
                    If ITtlVal5 <> 0 Then
                        Back_Details(TmpCnt) = MaxDWNumFormat(ITtlVal5, 2)
                    Else
                        Back_Details(TmpCnt) = ""
                    End If
                    If Len(Trim(Throw_Total_Footer(TmpCnt))) = 0 Then
                        Throw_Total_Footer(TmpCnt) = 0
                    End If
                    Throw_Total_Footer(TmpCnt) = MaxDWNumFormat(Throw_Total_Footer(TmpCnt) + ITtlVal5, 2)
                    TmpCnt = TmpCnt + 1
                End If

                If ITtlQty6 <> 0 Then
                    Back_Details(TmpCnt) = MaxDWNumFormat(ITtlQty6, 2)
                Else
                    Back_Details(TmpCnt) = ""
                End If
                If Len(Trim(Throw_Total_Footer(TmpCnt))) = 0 Then
                    Throw_Total_Footer(TmpCnt) = 0
                End If
                Throw_Total_Footer(TmpCnt) = MaxDWNumFormat(Throw_Total_Footer(TmpCnt) + ITtlQty6, 2)
                TmpCnt = TmpCnt + 1
                If ReportFilters(5) = "Y" Then
                    If ITtlVal6 <> 0 Then
                        Back_Details(TmpCnt) = MaxDWNumFormat(ITtlVal6, 2)
                    Else
                        Back_Details(TmpCnt) = ""
                    End If
                    If Len(Trim(Throw_Total_Footer(TmpCnt))) = 0 Then
                        Throw_Total_Footer(TmpCnt) = 0
                    End If
                    Throw_Total_Footer(TmpCnt) = MaxDWNumFormat(Throw_Total_Footer(TmpCnt) + ITtlVal6, 2)
                    TmpCnt = TmpCnt + 1
                End If

                If ITtlQty7 <> 0 Then
                    Back_Details(TmpCnt) = MaxDWNumFormat(ITtlQty7, 2)
                Else
                    Back_Details(TmpCnt) = ""
                End If
                If Len(Trim(Throw_Total_Footer(TmpCnt))) = 0 Then
                    Throw_Total_Footer(TmpCnt) = 0
                End If
                Throw_Total_Footer(TmpCnt) = MaxDWNumFormat(Throw_Total_Footer(TmpCnt) + ITtlQty7, 2)
                TmpCnt = TmpCnt + 1
                If ReportFilters(5) = "Y" Then
                    If ITtlVal7 <> 0 Then
                        Back_Details(TmpCnt) = MaxDWNumFormat(ITtlVal7, 2)
                    Else
                        Back_Details(TmpCnt) = ""
                    End If
                    If Len(Trim(Throw_Total_Footer(TmpCnt))) = 0 Then
                        Throw_Total_Footer(TmpCnt) = 0
                    End If
                    Throw_Total_Footer(TmpCnt) = MaxDWNumFormat(Throw_Total_Footer(TmpCnt) + ITtlVal7, 2)
                    TmpCnt = TmpCnt + 1
                End If

                If ITtlQty8 <> 0 Then
                    Back_Details(TmpCnt) = MaxDWNumFormat(ITtlQty8, 2)
                Else
                    Back_Details(TmpCnt) = ""
                End If
                If Len(Trim(Throw_Total_Footer(TmpCnt))) = 0 Then
                    Throw_Total_Footer(TmpCnt) = 0
                End If
                Throw_Total_Footer(TmpCnt) = MaxDWNumFormat(Throw_Total_Footer(TmpCnt) + ITtlQty8, 2)
                TmpCnt = TmpCnt + 1
                If ReportFilters(5) = "Y" Then
                    If ITtlVal8 <> 0 Then
                        Back_Details(TmpCnt) = MaxDWNumFormat(ITtlVal8, 2)
                    Else
                        Back_Details(TmpCnt) = ""
                    End If
                    If Len(Trim(Throw_Total_Footer(TmpCnt))) = 0 Then
                        Throw_Total_Footer(TmpCnt) = 0
                    End If
                    Throw_Total_Footer(TmpCnt) = MaxDWNumFormat(Throw_Total_Footer(TmpCnt) + ITtlVal8, 2)
                    TmpCnt = TmpCnt + 1
                End If

                If ITtlQty9 <> 0 Then
                    Back_Details(TmpCnt) = MaxDWNumFormat(ITtlQty9, 2)
                Else
                    Back_Details(TmpCnt) = ""
                End If
                If Len(Trim(Throw_Total_Footer(TmpCnt))) = 0 Then
                    Throw_Total_Footer(TmpCnt) = 0
                End If
                Throw_Total_Footer(TmpCnt) = MaxDWNumFormat(Throw_Total_Footer(TmpCnt) + ITtlQty9, 2)
                TmpCnt = TmpCnt + 1
                If ReportFilters(5) = "Y" Then
                    If ITtlVal9 <> 0 Then
                        Back_Details(TmpCnt) = MaxDWNumFormat(ITtlVal9, 2)
                    Else
                        Back_Details(TmpCnt) = ""
                    End If
                    If Len(Trim(Throw_Total_Footer(TmpCnt))) = 0 Then
                        Throw_Total_Footer(TmpCnt) = 0
                    End If
                    Throw_Total_Footer(TmpCnt) = MaxDWNumFormat(Throw_Total_Footer(TmpCnt) + ITtlVal9, 2)
                    TmpCnt = TmpCnt + 1
                End If

                If ITtlQty10 <> 0 Then
                    Back_Details(TmpCnt) = MaxDWNumFormat(ITtlQty10, 2)
                Else
                    Back_Details(TmpCnt) = ""
                End If
                If Len(Trim(Throw_Total_Footer(TmpCnt))) = 0 Then
                    Throw_Total_Footer(TmpCnt) = 0
                End If
                Throw_Total_Footer(TmpCnt) = MaxDWNumFormat(Throw_Total_Footer(TmpCnt) + ITtlQty10, 2)
                TmpCnt = TmpCnt + 1
                If ReportFilters(5) = "Y" Then
                    If ITtlVal10 <> 0 Then
                        Back_Details(TmpCnt) = MaxDWNumFormat(ITtlVal10, 2)
                    Else
                        Back_Details(TmpCnt) = ""
                    End If
                    If Len(Trim(Throw_Total_Footer(TmpCnt))) = 0 Then
                        Throw_Total_Footer(TmpCnt) = 0
                    End If
                    Throw_Total_Footer(TmpCnt) = MaxDWNumFormat(Throw_Total_Footer(TmpCnt) + ITtlVal10, 2)
                    TmpCnt = TmpCnt + 1
                End If

                If ITtlQty11 <> 0 Then
                    Back_Details(TmpCnt) = MaxDWNumFormat(ITtlQty11, 2)
                Else
                    Back_Details(TmpCnt) = ""
                End If
                If Len(Trim(Throw_Total_Footer(TmpCnt))) = 0 Then
                    Throw_Total_Footer(TmpCnt) = 0
                End If
                Throw_Total_Footer(TmpCnt) = MaxDWNumFormat(Throw_Total_Footer(TmpCnt) + ITtlQty11, 2)
                TmpCnt = TmpCnt + 1
                If ReportFilters(5) = "Y" Then
                    If ITtlVal11 <> 0 Then
                        Back_Details(TmpCnt) = MaxDWNumFormat(ITtlVal11, 2)
                    Else
                        Back_Details(TmpCnt) = ""
                    End If
                    If Len(Trim(Throw_Total_Footer(TmpCnt))) = 0 Then
                        Throw_Total_Footer(TmpCnt) = 0
                    End If
                    Throw_Total_Footer(TmpCnt) = MaxDWNumFormat(Throw_Total_Footer(TmpCnt) + ITtlVal11, 2)
                    TmpCnt = TmpCnt + 1
                End If

                If ITtlQty12 <> 0 Then
                    Back_Details(TmpCnt) = MaxDWNumFormat(ITtlQty12, 2)
                Else
                    Back_Details(TmpCnt) = ""
                End If
                If Len(Trim(Throw_Total_Footer(TmpCnt))) = 0 Then
                    Throw_Total_Footer(TmpCnt) = 0
                End If
                Throw_Total_Footer(TmpCnt) = MaxDWNumFormat(Throw_Total_Footer(TmpCnt) + ITtlQty12, 2)
                TmpCnt = TmpCnt + 1
                If ReportFilters(5) = "Y" Then
                    If ITtlVal12 <> 0 Then
                        Back_Details(TmpCnt) = MaxDWNumFormat(ITtlVal12, 2)
                    Else
                        Back_Details(TmpCnt) = ""
                    End If
                    If Len(Trim(Throw_Total_Footer(TmpCnt))) = 0 Then
                        Throw_Total_Footer(TmpCnt) = 0
                    End If
                    Throw_Total_Footer(TmpCnt) = MaxDWNumFormat(Throw_Total_Footer(TmpCnt) + ITtlVal12, 2)
                    TmpCnt = TmpCnt + 1
                End If

                ' The total quantity is the negated raw sum; for example, rows of -3 and -2 give
                ' 5. Unlike the month cells, it is written even when it is zero.
                Back_Details(TmpCnt) = MaxDWNumFormat(ITtlQty * -1, InventorySettings.QtyDecimal)
                If Len(Trim(Throw_Total_Footer(TmpCnt))) = 0 Then
                    Throw_Total_Footer(TmpCnt) = 0
                End If
                Throw_Total_Footer(TmpCnt) = MaxDWNumFormat(Throw_Total_Footer(TmpCnt) + (ITtlQty * -1), InventorySettings.QtyDecimal)
                TmpCnt = TmpCnt + 1
                ' The total amount uses the same negation and is formatted with the currency
                ' decimal setting.
                If ReportFilters(5) = "Y" Then
                    Back_Details(TmpCnt) = MaxDWNumFormat(ITtlVal * -1, DefaultInfoSettings.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(TmpCnt))) = 0 Then
                        Throw_Total_Footer(TmpCnt) = 0
                    End If
                    Throw_Total_Footer(TmpCnt) = MaxDWNumFormat(Throw_Total_Footer(TmpCnt) + (ITtlVal * -1), DefaultInfoSettings.CurrencyDecimalPlace)
                    TmpCnt = TmpCnt + 1
                End If

                ' InsR receives the finished buffer and the group code before the row itself is
                ' built from Back_Details and added to the list.
                InsR(MastList, Back_Details, 0, 1, 1, 1, TmpRs.Fields("code").Value)
                ' The ListViewItem(String()) constructor uses element 0 as the item text and each
                ' later element as a subitem in order, so every cell lands in the column with the
                ' same index.
                OneData = New ListViewItem(Back_Details)
                ' The Tag is a semicolon-separated string. It holds a report key, then
                ' ReportFilters 0 and 1, the literal "GROUP", this group's name looked up from its
                ' code, and ReportFilters 4 to 7. This keeps the filter layout with the group
                ' fixed to the current row.
                OneData.Tag = "SalesItemGroupWiseStandardMonthly2" & ";" & ReportFilters(0) & ";" & ReportFilters(1) & ";" & "GROUP" & ";" & MasterData.MasterCode2Name(TmpRs.Fields("code").Value) & ";" & ReportFilters(4) & ";" & ReportFilters(5) & ";" & ReportFilters(6) & ";" & ReportFilters(7) & ";"
                MastList.Items.Add(OneData)
            End If
            ' The cursor advances outside the CnTotEntered check, so a skipped group still moves
            ' the loop on.
            TmpRs.MoveNext()
        End While
        ' After the last group, the list and the accumulated footer array are passed to
        ' FooterTotal. Its result replaces Throw_Total_Footer and reaches the caller through the
        ' ByRef parameter.
        Throw_Total_Footer = FooterTotal(MastList, Throw_Total_Footer)
        ' EndUpdate must follow the last Add so that the list repaints with all its rows.
        MastList.EndUpdate()

        '-----------Its use for Backgroung Process will run when report is loading.
        AppGlobals.tmpentercnt = True
        ' At the end both flags are raised and the bar is hidden. DoEvents then lets pending
        ' window messages run, so the hidden bar and the finished list are drawn.
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        System.Windows.Forms.Application.DoEvents()

    End Sub
End Class
