' Builds a monthly sales listing. It lays out ListView columns for twelve months counted from the
' books' start date, then reads the type-6 masters under the chosen group. For each master it runs
' a tran2 aggregate query and folds the returned rows, month by month, into one string row. That
' row array feeds both the list item and the running totals in Throw_Total_Footer, so cell
' positions, column order and footer slots must stay in step: month m quantity at 2m-1, its amount
' at 2m, totals at 25 and 26. QtyOnlyRow compacts that layout when amounts are off, for each row
' and for the footer. Reload, abort and progress state sit in ReportReload, AppGlobals flags and
' the shared ProgressCounter, and every exit passes through L1.
Imports System.Data.OleDb
Imports System.Math
Imports System.Collections
Imports VB = Microsoft.VisualBasic

Partial Public Class MixReport


    ''' <summary>
    ''' Fills MastList with one row per child group of the group named in ReportFilters(3). Each row
    ''' has twelve monthly quantity columns starting at AppGlobals.Comp_BooksFrom, optional amount
    ''' columns and yearly totals. Each group's figures are also added into Throw_Total_Footer.
    ''' ReportFilters must have entries up to index 6, and Throw_Total_Footer at least 27.
    ''' </summary>
    Sub loadSalesItemGroupWiseStandardMonthly2(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer As String(), ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster As String(), ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' Selects the SQL dialect below: "Acc_Model" gets the quoted DatePart interval with no
        ' alias, and any other value gets the unquoted interval aliased as month.
        Dim DbEngine As String = DatabaseHandles.ActiveModel
        Dim AmtSum As Double, FinalTotalSum As Double
        ' When refresh is ticked and an earlier run has already set ReportReload, nothing is
        ' rebuilt and control jumps to L1. Otherwise ReportReload is set here, so the next call
        ' with refresh ticked takes that early exit.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True : AppGlobals.reportAbort = True : PrgressBar.Visible = False : Application.DoEvents() : GoTo L1
        Else
            ReportReload = True
        End If
        LableHading.Text = "Item Group Wise Sales (Monthly)"
        ' Columns are cleared as well as items because the column set depends on the amount filter
        ' in ReportFilters(5).
        MastList.Items.Clear() : MastList.Columns.Clear() : MastList.Refresh()

        ReportHead1113(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        ' Thirteen slots are declared, but only 0 to 11 are filled, one per report month.
        Dim thcolm(12) As Object
        Dim thmonth(12) As Object
        Dim ix1 As Integer
        Dim stdate As Date = AppGlobals.Comp_BooksFrom

        ' Report month k is the books' start date plus k months. Example: books from 1 April give
        ' thcolm(0) = "Apr" and thmonth(0) = 4, and ix1 = 9 reaches January with thmonth(9) = 1,
        ' so the year wraps with no special case.
        For ix1 = 0 To 11

            ' The header takes the first three letters of MonthName, which returns the month name
            ' in the current culture.
            thcolm(ix1) = Mid(MonthName(Month(DateAdd(DateInterval.Month, ix1, stdate))), 1, 3)
            ' Plain month numbers 1 to 12, matching what DatePart returns in the query's first
            ' column; the row loop compares against these.
            thmonth(ix1) = Month(DateAdd(DateInterval.Month, ix1, stdate))
        Next ix1


        ' Columns mirror the row array: name at 0, month m quantity at 2m-1, and its amount at 2m
        ' when amounts are on. That gives 27 columns with amounts and 14 without. Example: with
        ' books from April, "Jun Qty." is month 3, which is cells 5 and 6.
        MastList.Columns.Add("Item Group Name", 180, HorizontalAlignment.Left)
        MastList.Columns.Add(thcolm(0) & " Qty.", 70, HorizontalAlignment.Right)
        ' An amount column follows a quantity column only when ReportFilters(5) is "Y"; every
        ' other value gives quantities only.
        If ReportFilters(5) = "Y" Then MastList.Columns.Add(" Amount ", 70, HorizontalAlignment.Right)
        MastList.Columns.Add(thcolm(1) & " Qty.", 70, HorizontalAlignment.Right)
        If ReportFilters(5) = "Y" Then MastList.Columns.Add(" Amount ", 70, HorizontalAlignment.Right)
        MastList.Columns.Add(thcolm(2) & " Qty.", 70, HorizontalAlignment.Right)
        If ReportFilters(5) = "Y" Then MastList.Columns.Add(" Amount ", 70, HorizontalAlignment.Right)
        MastList.Columns.Add(thcolm(3) & " Qty.", 70, HorizontalAlignment.Right)
        If ReportFilters(5) = "Y" Then MastList.Columns.Add(" Amount ", 70, HorizontalAlignment.Right)
        MastList.Columns.Add(thcolm(4) & " Qty.", 70, HorizontalAlignment.Right)
        If ReportFilters(5) = "Y" Then MastList.Columns.Add(" Amount ", 70, HorizontalAlignment.Right)
        MastList.Columns.Add(thcolm(5) & " Qty.", 70, HorizontalAlignment.Right)
        If ReportFilters(5) = "Y" Then MastList.Columns.Add(" Amount ", 70, HorizontalAlignment.Right)
        MastList.Columns.Add(thcolm(6) & " Qty.", 70, HorizontalAlignment.Right)
        If ReportFilters(5) = "Y" Then MastList.Columns.Add(" Amount ", 70, HorizontalAlignment.Right)
        MastList.Columns.Add(thcolm(7) & " Qty.", 70, HorizontalAlignment.Right)
        If ReportFilters(5) = "Y" Then MastList.Columns.Add(" Amount ", 70, HorizontalAlignment.Right)
        MastList.Columns.Add(thcolm(8) & " Qty.", 70, HorizontalAlignment.Right)
        If ReportFilters(5) = "Y" Then MastList.Columns.Add(" Amount ", 70, HorizontalAlignment.Right)
        MastList.Columns.Add(thcolm(9) & " Qty.", 70, HorizontalAlignment.Right)
        If ReportFilters(5) = "Y" Then MastList.Columns.Add(" Amount ", 70, HorizontalAlignment.Right)
        MastList.Columns.Add(thcolm(10) & " Qty.", 70, HorizontalAlignment.Right)
        If ReportFilters(5) = "Y" Then MastList.Columns.Add(" Amount ", 70, HorizontalAlignment.Right)
        MastList.Columns.Add(thcolm(11) & " Qty.", 70, HorizontalAlignment.Right)
        If ReportFilters(5) = "Y" Then MastList.Columns.Add(" Amount ", 70, HorizontalAlignment.Right)

        ' The totals sit in cells 25 and 26 of the full layout; without amounts QtyOnlyRow moves
        ' total quantity to cell 13.
        MastList.Columns.Add("Total Qty.", 70, HorizontalAlignment.Right)
        If ReportFilters(5) = "Y" Then MastList.Columns.Add("Total Amount ", 70, HorizontalAlignment.Right)

        MastList.View = View.Details : MastList.GridLines = True : MastList.FullRowSelect = True

        MovLastRecord2("SalesItemGroupWiseStandardMonthly2", MastList)


        ' String cells for the current row, reused for each child master. Inside this method the
        ' name ArrayList refers to this local array. Only slots 0 to 26 receive report data.
        Dim ArrayList(100) As String
        ' Running quantity sums per report month for the current child; they are zeroed together
        ' with the cells on the child's first row.
        Dim M1total As Double = 0
        Dim M2total As Double = 0
        Dim M3total As Double = 0
        Dim M4total As Double = 0
        Dim M5total As Double = 0
        Dim M6total As Double = 0
        Dim M7total As Double = 0
        Dim M8total As Double = 0
        Dim M9total As Double = 0
        Dim M10total As Double = 0
        Dim M11total As Double = 0
        Dim M12total As Double = 0
        ' Running amount sums per report month, filled only when amounts are on.
        Dim M1Amt As Double = 0
        Dim M2Amt As Double = 0
        Dim M3Amt As Double = 0
        Dim M4Amt As Double = 0
        Dim M5Amt As Double = 0
        Dim M6Amt As Double = 0
        Dim M7Amt As Double = 0
        Dim M8Amt As Double = 0
        Dim M9Amt As Double = 0
        Dim M10Amt As Double = 0
        Dim M11Amt As Double = 0
        Dim M12Amt As Double = 0


        ' Rebuilt from the row array on every query row, so after a child's loop it holds that
        ' child's complete figures.
        Dim ItemNewRw As New ListViewItem

        ' Called a second time; Lbl_Header4 and Lbl_Header5 are set after it, so any text it
        ' writes to them is replaced.
        ReportHead1113(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)                'header name
        If ReportFilters(2) = "ALL" Then
            Lbl_Header4.Text = "ALL Groups , MC : " & ReportFilters(1)
        Else
            If ReportFilters(2) = "GROUP" Then Lbl_Header4.Text = "Group Name : " & ReportFilters(3) & " MC : " & ReportFilters(1)
        End If
        Lbl_Header5.Text = "Monthly"

        Dim mRs22 As New ADODB.Recordset
        Dim sqlquery2 As String
        ' Selects masters of type 6 whose parent is the group named in ReportFilters(3), resolved
        ' to a code with master type 5. Each one found can give one report row, in name order.
        sqlquery2 = "select code, name from master1 where mastertype=6 and parentgrp=" & MasterData.MasterName2Code(ReportFilters(3), 5, 0) & " order by name"       'hid group filter
        ' This recordset drives the outer loop and stays open until L1 closes it.
        mRs22 = QueryExecutor.RunSqlQueryReturn(sqlquery2, 1)

        ' ProgressCounter is shared class state; it is set to 1 again for each child before its
        ' rows are counted.
        ProgressCounter = 1
        While Not mRs22.EOF
            Dim sSQL2 As String

            ' The inner select groups tran2 by month, item, unit v4, voucher type and voucher. One
            ' month can therefore return several rows, and the loop below adds them together.
            sSQL2 = "select * from ( select "

            If DbEngine = "Acc_Model" Then 'all case
                ' The Access form leaves the month column unnamed, which is why the loop reads it
                ' by position as mRs2(0); it must stay the first selected column in both dialects.
                sSQL2 = sSQL2 & " DatePart('m',dated)"
            Else
                sSQL2 = sSQL2 & " DatePart(M,dated) as month"
            End If

            ' amt is summed from GSTSummary for the same voucher and item code, separately from
            ' the tran2 grouping. qty comes from the sum of v145.
            sSQL2 = sSQL2 & " ,mastercode1,sum(v145) as qty,sum(v146) as altqty ,sum(v147) as subqty,vchtype, (select sum(actualamt) from GSTSummary as g where g.vchcode=tran2.vchcode and g.itemcode=tran2.mastercode1) as amt,sum(v3) as taxableamt"
            sSQL2 = sSQL2 & " , (select name from master1 where code=tran2.mastercode1) as itemname"
            sSQL2 = sSQL2 & " , (select name from master1 where code=tran2.v4) as mainunit "
            sSQL2 = sSQL2 & " , (select name from master1 where code in  (select v4 from master1 where code=tran2.mastercode1)) as altunit "
            sSQL2 = sSQL2 & " , (select name from master1 where code in  (select v8 from master1 where code=tran2.mastercode1)) as subunit "
            sSQL2 = sSQL2 & " from tran2"
            ' Rows are limited to voucher types 9 and 3 with trantype 1, and to the code of the
            ' child currently under mRs22.
            sSQL2 = sSQL2 & " where vchtype in(9,3) and trantype=1 and mastercode1 in (" & mRs22("code").Value & ")  "

            ' When ReportFilters(0) is "Y", rows are further limited to the mastercode2 resolved
            ' from the name in ReportFilters(1) as master type 11.
            If ReportFilters(0) = "Y" Then
                sSQL2 = sSQL2 & " and mastercode2 in (" & MasterData.MasterName2Code(ReportFilters(1), 11, 0) & ")"
            End If

            If DbEngine = "Acc_Model" Then 'all case
                sSQL2 = sSQL2 & " group by DatePart('m',dated) ,mastercode1 ,v4,vchtype,vchcode,mastercode1 "
            Else
                sSQL2 = sSQL2 & " group by DatePart(M,dated) ,mastercode1 ,v4,vchtype,vchcode,mastercode1 "
            End If

            ' The derived table lets the filter test the summed qty, which drops voucher groups
            ' whose quantities cancel to zero.
            sSQL2 = sSQL2 & "  ) as v where v.qty <> 0  order by mastercode1 "

            Dim mRs2 As New ADODB.Recordset
            ' A fresh recordset per child, closed at the end of that child's pass.
            mRs2 = QueryExecutor.RunSqlQueryReturn(sSQL2, 1)
            ProgressCounter = 1
            Dim oldmastername As String = ""
            ' Sentinel meaning no row of this child has been read yet. It fits in a Long and is
            ' reset for every child.
            Dim oldmastercode As Long = 999999999999999999
            Dim PrintCode As Object = ""

            ' A child with no matching rows adds no list item and nothing to the footer.
            If mRs2.RecordCount > 0 Then

                While Not mRs2.EOF
                    ' reportAbort is polled once per row. When it is set, the inner recordset is
                    ' closed here and L1 closes the outer one.
                    If AppGlobals.reportAbort = True Then mRs2.Close() : GoTo L1

                    ' The bar restarts for every child. Example: with 3 rows the values are
                    ' CInt(33.3) = 33, then 67, then 100.
                    PrgressBar.Value = CInt(ProgressCounter / mRs2.RecordCount * 100)
                    ProgressCounter = ProgressCounter + 1

                    ' True on each child's first row. At that point oldmastercode still holds the
                    ' sentinel; afterwards it holds this child's code. That first row is where
                    ' cells and sums are cleared.
                    If oldmastercode = 999999999999999999 Or oldmastercode <> mRs22("code").Value Then

                        If oldmastercode <> 999999999999999999 Then
                            MastList.Items.Add(ItemNewRw)

                            If ArrayList(1) <> "" Then '1m qte
                                ' An empty footer slot is set to 0 first, because CDbl of an empty
                                ' string would throw.
                                If Len(Trim(Throw_Total_Footer(1))) = 0 Then Throw_Total_Footer(1) = 0
                                Throw_Total_Footer(1) = RoundNumber(CDbl(Throw_Total_Footer(1)) + CDbl(ArrayList(1)), 2)
                            End If
                            If ArrayList(2) <> "" Then '1m amt
                                If Len(Trim(Throw_Total_Footer(2))) = 0 Then Throw_Total_Footer(2) = 0
                                Throw_Total_Footer(2) = RoundNumber(CDbl(Throw_Total_Footer(2)) + CDbl(ArrayList(2)), 2)
                            End If

                            If ArrayList(3) <> "" Then '2m qte
                                If Len(Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0
                                Throw_Total_Footer(3) = RoundNumber(CDbl(Throw_Total_Footer(3)) + CDbl(ArrayList(3)), 2)
                            End If
                            If ArrayList(4) <> "" Then '2m amt
                                If Len(Trim(Throw_Total_Footer(4))) = 0 Then Throw_Total_Footer(4) = 0
                                Throw_Total_Footer(4) = RoundNumber(CDbl(Throw_Total_Footer(4)) + CDbl(ArrayList(4)), 2)
                            End If

                            If ArrayList(5) <> "" Then '3m qte
                                If Len(Trim(Throw_Total_Footer(5))) = 0 Then Throw_Total_Footer(5) = 0
                                Throw_Total_Footer(5) = RoundNumber(CDbl(Throw_Total_Footer(5)) + CDbl(ArrayList(5)), 2)
                            End If
                            If ArrayList(6) <> "" Then '3m amt
                                If Len(Trim(Throw_Total_Footer(6))) = 0 Then Throw_Total_Footer(6) = 0
                                Throw_Total_Footer(6) = RoundNumber(CDbl(Throw_Total_Footer(6)) + CDbl(ArrayList(6)), 2)
                            End If

                            If ArrayList(7) <> "" Then '4m qte
                                If Len(Trim(Throw_Total_Footer(7))) = 0 Then Throw_Total_Footer(7) = 0
                                Throw_Total_Footer(7) = RoundNumber(CDbl(Throw_Total_Footer(7)) + CDbl(ArrayList(7)), 2)
                            End If
                            If ArrayList(8) <> "" Then '4m amt
                                If Len(Trim(Throw_Total_Footer(8))) = 0 Then Throw_Total_Footer(8) = 0
                                Throw_Total_Footer(8) = RoundNumber(CDbl(Throw_Total_Footer(8)) + CDbl(ArrayList(8)), 2)
                            End If

                            If ArrayList(9) <> "" Then '5m qte
                                If Len(Trim(Throw_Total_Footer(9))) = 0 Then Throw_Total_Footer(9) = 0
                                Throw_Total_Footer(9) = RoundNumber(CDbl(Throw_Total_Footer(9)) + CDbl(ArrayList(9)), 2)
                            End If
                            If ArrayList(10) <> "" Then '5m amt
                                If Len(Trim(Throw_Total_Footer(10))) = 0 Then Throw_Total_Footer(10) = 0
                                Throw_Total_Footer(10) = RoundNumber(CDbl(Throw_Total_Footer(10)) + CDbl(ArrayList(10)), 2)
                            End If

                            If ArrayList(11) <> "" Then '6m qte
                                If Len(Trim(Throw_Total_Footer(11))) = 0 Then Throw_Total_Footer(11) = 0
                                Throw_Total_Footer(11) = RoundNumber(CDbl(Throw_Total_Footer(11)) + CDbl(ArrayList(11)), 2)
                            End If
                            If ArrayList(12) <> "" Then '6m amt
                                If Len(Trim(Throw_Total_Footer(12))) = 0 Then Throw_Total_Footer(12) = 0
                                Throw_Total_Footer(12) = RoundNumber(CDbl(Throw_Total_Footer(12)) + CDbl(ArrayList(12)), 2)
                            End If

                            If ArrayList(13) <> "" Then '7m qte
                                If Len(Trim(Throw_Total_Footer(13))) = 0 Then Throw_Total_Footer(13) = 0
                                Throw_Total_Footer(13) = RoundNumber(CDbl(Throw_Total_Footer(13)) + CDbl(ArrayList(13)), 2)
                            End If
                            If ArrayList(14) <> "" Then '7m amt
                                If Len(Trim(Throw_Total_Footer(14))) = 0 Then Throw_Total_Footer(14) = 0
                                Throw_Total_Footer(14) = RoundNumber(CDbl(Throw_Total_Footer(14)) + CDbl(ArrayList(14)), 2)
                            End If

                            If ArrayList(15) <> "" Then '8m qte
                                If Len(Trim(Throw_Total_Footer(15))) = 0 Then Throw_Total_Footer(15) = 0
                                Throw_Total_Footer(15) = RoundNumber(CDbl(Throw_Total_Footer(15)) + CDbl(ArrayList(15)), 2)
                            End If
                            If ArrayList(16) <> "" Then '8m amt
                                If Len(Trim(Throw_Total_Footer(16))) = 0 Then Throw_Total_Footer(16) = 0
                                Throw_Total_Footer(16) = RoundNumber(CDbl(Throw_Total_Footer(16)) + CDbl(ArrayList(16)), 2)
                            End If

                            If ArrayList(17) <> "" Then '9m qte
                                If Len(Trim(Throw_Total_Footer(17))) = 0 Then Throw_Total_Footer(17) = 0
                                Throw_Total_Footer(17) = RoundNumber(CDbl(Throw_Total_Footer(17)) + CDbl(ArrayList(17)), 2)
                            End If
                            If ArrayList(18) <> "" Then '9m amt
                                If Len(Trim(Throw_Total_Footer(18))) = 0 Then Throw_Total_Footer(18) = 0
                                Throw_Total_Footer(18) = RoundNumber(CDbl(Throw_Total_Footer(18)) + CDbl(ArrayList(18)), 2)
                            End If

                            If ArrayList(19) <> "" Then '10m qte
                                If Len(Trim(Throw_Total_Footer(19))) = 0 Then Throw_Total_Footer(19) = 0
                                Throw_Total_Footer(19) = RoundNumber(CDbl(Throw_Total_Footer(19)) + CDbl(ArrayList(19)), 2)
                            End If
                            If ArrayList(20) <> "" Then '10m amt
                                If Len(Trim(Throw_Total_Footer(20))) = 0 Then Throw_Total_Footer(20) = 0
                                Throw_Total_Footer(20) = RoundNumber(CDbl(Throw_Total_Footer(20)) + CDbl(ArrayList(20)), 2)
                            End If

                            If ArrayList(21) <> "" Then '11m qte
                                If Len(Trim(Throw_Total_Footer(21))) = 0 Then Throw_Total_Footer(21) = 0
                                Throw_Total_Footer(21) = RoundNumber(CDbl(Throw_Total_Footer(21)) + CDbl(ArrayList(21)), 2)
                            End If
                            If ArrayList(22) <> "" Then '11m amt
                                If Len(Trim(Throw_Total_Footer(22))) = 0 Then Throw_Total_Footer(22) = 0
                                Throw_Total_Footer(22) = RoundNumber(CDbl(Throw_Total_Footer(22)) + CDbl(ArrayList(22)), 2)
                            End If

                            If ArrayList(23) <> "" Then '12m qte
                                If Len(Trim(Throw_Total_Footer(23))) = 0 Then Throw_Total_Footer(23) = 0
                                Throw_Total_Footer(23) = RoundNumber(CDbl(Throw_Total_Footer(23)) + CDbl(ArrayList(23)), 2)
                            End If
                            If ArrayList(24) <> "" Then '12m amt
                                If Len(Trim(Throw_Total_Footer(24))) = 0 Then Throw_Total_Footer(24) = 0
                                Throw_Total_Footer(24) = RoundNumber(CDbl(Throw_Total_Footer(24)) + CDbl(ArrayList(24)), 2)
                            End If

                            If ArrayList(25) <> "" Then 'total qty
                                If Len(Trim(Throw_Total_Footer(25))) = 0 Then Throw_Total_Footer(25) = 0
                                Throw_Total_Footer(25) = RoundNumber(CDbl(Throw_Total_Footer(25)) + CDbl(ArrayList(25)), 2)
                            End If
                            If ArrayList(26) <> "" Then 'total amt
                                If Len(Trim(Throw_Total_Footer(26))) = 0 Then Throw_Total_Footer(26) = 0
                                Throw_Total_Footer(26) = RoundNumber(CDbl(Throw_Total_Footer(26)) + CDbl(ArrayList(26)), 2)
                            End If

                        End If

                        ' Clearing the cells keeps an earlier child's figures out of months where
                        ' this child has no rows. Such cells stay empty and are skipped when
                        ' footers are summed.
                        ArrayList(0) = ""
                        ArrayList(1) = ""
                        ArrayList(2) = ""
                        ArrayList(3) = ""
                        ArrayList(4) = ""
                        ArrayList(5) = ""
                        ArrayList(6) = ""
                        ArrayList(7) = ""
                        ArrayList(8) = ""
                        ArrayList(9) = ""
                        ArrayList(10) = ""
                        ArrayList(11) = ""
                        ArrayList(12) = ""
                        ArrayList(13) = ""
                        ArrayList(14) = ""
                        ArrayList(15) = ""
                        ArrayList(16) = ""
                        ArrayList(17) = ""
                        ArrayList(18) = ""
                        ArrayList(19) = ""
                        ArrayList(20) = ""
                        ArrayList(21) = ""
                        ArrayList(22) = ""
                        ArrayList(23) = ""
                        ArrayList(24) = ""
                        ArrayList(25) = ""
                        ArrayList(26) = ""
                        ArrayList(27) = ""
                        ArrayList(28) = ""
                        ArrayList(29) = ""
                        ArrayList(30) = ""
                        ArrayList(31) = ""
                        ArrayList(32) = ""
                        ArrayList(33) = ""
                        ArrayList(34) = ""
                        ArrayList(35) = ""
                        ArrayList(36) = ""
                        ArrayList(37) = ""
                        ArrayList(38) = ""
                        ArrayList(39) = ""

                        ArrayList(31) = ""
                        ArrayList(32) = ""
                        ArrayList(33) = ""
                        ArrayList(34) = ""
                        ArrayList(35) = ""
                        ArrayList(36) = ""
                        ArrayList(37) = ""
                        ArrayList(38) = ""
                        ArrayList(39) = ""
                        ArrayList(40) = ""

                        ' AmtSum and FinalTotalSum feed the two total cells and restart with each
                        ' child.
                        AmtSum = 0
                        FinalTotalSum = 0

                        M1total = 0
                        M2total = 0
                        M3total = 0
                        M4total = 0
                        M5total = 0
                        M6total = 0
                        M7total = 0
                        M8total = 0
                        M9total = 0
                        M10total = 0
                        M11total = 0
                        M12total = 0
                        M1Amt = 0
                        M2Amt = 0
                        M3Amt = 0
                        M4Amt = 0
                        M5Amt = 0
                        M6Amt = 0
                        M7Amt = 0
                        M8Amt = 0
                        M9Amt = 0
                        M10Amt = 0
                        M11Amt = 0
                        M12Amt = 0


                    End If
                    ' The name cell is filled on the child's first row, while oldmastercode still
                    ' differs from the current code.
                    If oldmastercode <> mRs22("code").Value Then ArrayList(0) = mRs22("name").Value

                    ' Only the month number is compared, so a row from any year lands in that
                    ' month's column. Each number 1 to 12 appears once in thmonth, so exactly one
                    ' branch matches a valid month.
                    If mRs2(0).Value = thmonth(0) Then

                        ' Quantities are summed as read and shown negated. Example: rows of -5 and
                        ' -3 in the first month give M1total = -8, and cell 1 is RoundNumber of 8.
                        M1total = M1total + mRs2("qty").Value
                        FinalTotalSum = FinalTotalSum + mRs2("qty").Value
                        ArrayList(1) = RoundNumber(M1total * (-1), 2) '(i) amt qty

                        If ReportFilters(5) = "Y" Then
                            ' Each row's amount is negated and passed through RoundNumber before
                            ' it is added, while AmtSum adds the raw amount and is negated only
                            ' for the total. The total amount cell can therefore differ slightly
                            ' from the sum of the month amount cells.
                            M1Amt = M1Amt + RoundNumber(mRs2("amt").Value * (-1), 2)
                            AmtSum = AmtSum + mRs2("amt").Value
                            ArrayList(2) = RoundNumber(M1Amt, 2)
                        End If

                    ElseIf mRs2(0).Value = thmonth(1) Then

                        ' Months 2 to 12 repeat this pattern with quantity in cell 2m-1 and amount
                        ' in cell 2m; for month 2 those are cells 3 and 4.
                        M2total = M2total + mRs2("qty").Value
                        FinalTotalSum = FinalTotalSum + mRs2("qty").Value
                        ArrayList(3) = RoundNumber(M2total * (-1), 2) '(i) amt qty

                        If ReportFilters(5) = "Y" Then
                            M2Amt = M2Amt + RoundNumber(mRs2("amt").Value * (-1), 2)
                            AmtSum = AmtSum + mRs2("amt").Value
                            ArrayList(4) = RoundNumber(M2Amt, 2)
                        End If

                    ElseIf mRs2(0).Value = thmonth(2) Then

                        M3total = M3total + mRs2("qty").Value
                        FinalTotalSum = FinalTotalSum + mRs2("qty").Value
                        ArrayList(5) = RoundNumber(M3total * (-1), 2) '(i) amt qty

                        If ReportFilters(5) = "Y" Then
                            M3Amt = M3Amt + RoundNumber(mRs2("amt").Value * (-1), 2)
                            AmtSum = AmtSum + mRs2("amt").Value
                            ArrayList(6) = RoundNumber(M3Amt, 2)
                        End If

                    ElseIf mRs2(0).Value = thmonth(3) Then

                        M4total = M4total + mRs2("qty").Value
                        FinalTotalSum = FinalTotalSum + mRs2("qty").Value
                        ArrayList(7) = RoundNumber(M4total * (-1), 2) '(i) amt qty

                        If ReportFilters(5) = "Y" Then
                            M4Amt = M4Amt + RoundNumber(mRs2("amt").Value * (-1), 2)
                            AmtSum = AmtSum + mRs2("amt").Value
                            ArrayList(8) = RoundNumber(M4Amt, 2)
                        End If

                    ElseIf mRs2(0).Value = thmonth(4) Then

                        M5total = M5total + mRs2("qty").Value
                        FinalTotalSum = FinalTotalSum + mRs2("qty").Value
                        ArrayList(9) = RoundNumber(M5total * (-1), 2) '(i) amt qty

                        If ReportFilters(5) = "Y" Then
                            M5Amt = M5Amt + RoundNumber(mRs2("amt").Value * (-1), 2)
                            AmtSum = AmtSum + mRs2("amt").Value
                            ArrayList(10) = RoundNumber(M5Amt, 2)
                        End If

                    ElseIf mRs2(0).Value = thmonth(5) Then

                        M6total = M6total + mRs2("qty").Value
                        FinalTotalSum = FinalTotalSum + mRs2("qty").Value
                        ArrayList(11) = RoundNumber(M6total * (-1), 2) '(i) amt qty

                        If ReportFilters(5) = "Y" Then
                            M6Amt = M6Amt + RoundNumber(mRs2("amt").Value * (-1), 2)
                            AmtSum = AmtSum + mRs2("amt").Value
                            ArrayList(12) = RoundNumber(M6Amt, 2)
                        End If

                    ElseIf mRs2(0).Value = thmonth(6) Then

                        M7total = M7total + mRs2("qty").Value
                        FinalTotalSum = FinalTotalSum + mRs2("qty").Value
                        ArrayList(13) = RoundNumber(M7total * (-1), 2) '(i) amt qty

                        If ReportFilters(5) = "Y" Then
                            M7Amt = M7Amt + RoundNumber(mRs2("amt").Value * (-1), 2)
                            AmtSum = AmtSum + mRs2("amt").Value
                            ArrayList(14) = RoundNumber(M7Amt, 2)
                        End If

                    ElseIf mRs2(0).Value = thmonth(7) Then

                        M8total = M8total + mRs2("qty").Value
                        FinalTotalSum = FinalTotalSum + mRs2("qty").Value
                        ArrayList(15) = RoundNumber(M8total * (-1), 2) '(i) amt qty

                        If ReportFilters(5) = "Y" Then
                            M8Amt = M8Amt + RoundNumber(mRs2("amt").Value * (-1), 2)
                            AmtSum = AmtSum + mRs2("amt").Value
                            ArrayList(16) = RoundNumber(M8Amt, 2)
                        End If

                    ElseIf mRs2(0).Value = thmonth(8) Then

                        M9total = M9total + mRs2("qty").Value
                        FinalTotalSum = FinalTotalSum + mRs2("qty").Value
                        ArrayList(17) = RoundNumber(M9total * (-1), 2) '(i) amt qty

                        If ReportFilters(5) = "Y" Then
                            M9Amt = M9Amt + RoundNumber(mRs2("amt").Value * (-1), 2)
                            AmtSum = AmtSum + mRs2("amt").Value
                            ArrayList(18) = RoundNumber(M9Amt, 2)
                        End If

                    ElseIf mRs2(0).Value = thmonth(9) Then

                        M10total = M10total + mRs2("qty").Value
                        FinalTotalSum = FinalTotalSum + mRs2("qty").Value
                        ArrayList(19) = RoundNumber(M10total * (-1), 2) '(i) amt qty

                        If ReportFilters(5) = "Y" Then
                            M10Amt = M10Amt + RoundNumber(mRs2("amt").Value * (-1), 2)
                            AmtSum = AmtSum + mRs2("amt").Value
                            ArrayList(20) = RoundNumber(M10Amt, 2)
                        End If

                    ElseIf mRs2(0).Value = thmonth(10) Then

                        M11total = M11total + mRs2("qty").Value
                        FinalTotalSum = FinalTotalSum + mRs2("qty").Value
                        ArrayList(21) = RoundNumber(M11total * (-1), 2) '(i) amt qty

                        If ReportFilters(5) = "Y" Then
                            M11Amt = M11Amt + RoundNumber(mRs2("amt").Value * (-1), 2)
                            AmtSum = AmtSum + mRs2("amt").Value
                            ArrayList(22) = RoundNumber(M11Amt, 2)
                        End If

                    ElseIf mRs2(0).Value = thmonth(11) Then

                        ' The twelfth month fills cells 23 and 24, the last month slots before the
                        ' totals.
                        M12total = M12total + mRs2("qty").Value
                        FinalTotalSum = FinalTotalSum + mRs2("qty").Value
                        ArrayList(23) = RoundNumber(M12total * (-1), 2) '(i) amt qty

                        If ReportFilters(5) = "Y" Then

                            M12Amt = M12Amt + RoundNumber(mRs2("amt").Value * (-1), 2)
                            AmtSum = AmtSum + mRs2("amt").Value
                            ArrayList(24) = RoundNumber(M12Amt, 2)
                        End If

                    End If

                    ' Totals are rewritten on every row, so after the child's last row they cover
                    ' all its months.
                    ArrayList(25) = RoundNumber(FinalTotalSum * (-1), 2)
                    If ReportFilters(5) = "Y" Then ArrayList(26) = RoundNumber(AmtSum * (-1), 2)

                    ' Without amounts the row is compacted to 14 cells by QtyOnlyRow. With amounts
                    ' the whole 101-slot array is passed, and the details view shows only subitems
                    ' that have a column. The tag is a semicolon-separated string that starts with
                    ' "itemSaleTrans" and the child's name from MasterCode2Name, then has fixed
                    ' fields and filters 1, 5 and 6.
                    ItemNewRw = New ListViewItem(If(ReportFilters(5) = "Y", ArrayList, QtyOnlyRow(ArrayList))) : ItemNewRw.Tag = "itemSaleTrans;" & MasterData.MasterCode2Name(mRs22("code").Value) & ";ALL;" & ";" & ";" & ";" & "ONE;" & ReportFilters(1) & ";" & ";" & "" & ";" & "NAME" & ";" & "MAIN" & ";" & ReportFilters(5) & ";" & "" & ";" & ReportFilters(6) & ";"
                    ' Appends every filter from index 3 to the last, each followed by ";", after
                    ' the fixed part of the tag.
                    For i1 As Integer = 3 To ReportFilters.Count - 1
                        ItemNewRw.Tag = ItemNewRw.Tag & ReportFilters(i1) & ";"
                    Next

                    ' Marks this child as started, so later rows skip the reset and keep adding to
                    ' the same sums.
                    oldmastercode = mRs22("code").Value


                    If oldmastercode = 999999999999999999 Or oldmastercode <> mRs22("code").Value Then
                        MastList.Items.Add(ItemNewRw)

                    End If


                    mRs2.MoveNext()
                End While

                ' Adds the child's single row once its query rows are exhausted; its cells now
                ' hold the full twelve-month figures that are added into the footer below.
                MastList.Items.Add(ItemNewRw)

                'total qty
                If ArrayList(1) <> "" Then '1m qte  
                    ' Footer slots follow the full 27-cell layout even when amounts are off. In
                    ' that case the even slots receive nothing, because those cells stay empty.
                    If Len(Trim(Throw_Total_Footer(1))) = 0 Then Throw_Total_Footer(1) = 0
                    Throw_Total_Footer(1) = RoundNumber(CDbl(Throw_Total_Footer(1)) + CDbl(ArrayList(1)), 2)
                End If
                If ArrayList(2) <> "" Then '1m amt  
                    If Len(Trim(Throw_Total_Footer(2))) = 0 Then Throw_Total_Footer(2) = 0
                    Throw_Total_Footer(2) = RoundNumber(CDbl(Throw_Total_Footer(2)) + CDbl(ArrayList(2)), 2)
                End If

                If ArrayList(3) <> "" Then '2m qte  
                    If Len(Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0
                    Throw_Total_Footer(3) = RoundNumber(CDbl(Throw_Total_Footer(3)) + CDbl(ArrayList(3)), 2)
                End If
                If ArrayList(4) <> "" Then '2m amt  
                    If Len(Trim(Throw_Total_Footer(4))) = 0 Then Throw_Total_Footer(4) = 0
                    Throw_Total_Footer(4) = RoundNumber(CDbl(Throw_Total_Footer(4)) + CDbl(ArrayList(4)), 2)
                End If

                If ArrayList(5) <> "" Then '3m qte  
                    If Len(Trim(Throw_Total_Footer(5))) = 0 Then Throw_Total_Footer(5) = 0
                    Throw_Total_Footer(5) = RoundNumber(CDbl(Throw_Total_Footer(5)) + CDbl(ArrayList(5)), 2)
                End If
                If ArrayList(6) <> "" Then '3m amt  
                    If Len(Trim(Throw_Total_Footer(6))) = 0 Then Throw_Total_Footer(6) = 0
                    Throw_Total_Footer(6) = RoundNumber(CDbl(Throw_Total_Footer(6)) + CDbl(ArrayList(6)), 2)
                End If

                If ArrayList(7) <> "" Then '4m qte  
                    If Len(Trim(Throw_Total_Footer(7))) = 0 Then Throw_Total_Footer(7) = 0
                    Throw_Total_Footer(7) = RoundNumber(CDbl(Throw_Total_Footer(7)) + CDbl(ArrayList(7)), 2)
                End If
                If ArrayList(8) <> "" Then '4m amt  
                    If Len(Trim(Throw_Total_Footer(8))) = 0 Then Throw_Total_Footer(8) = 0
                    Throw_Total_Footer(8) = RoundNumber(CDbl(Throw_Total_Footer(8)) + CDbl(ArrayList(8)), 2)
                End If

                If ArrayList(9) <> "" Then '5m qte  
                    If Len(Trim(Throw_Total_Footer(9))) = 0 Then Throw_Total_Footer(9) = 0
                    Throw_Total_Footer(9) = RoundNumber(CDbl(Throw_Total_Footer(9)) + CDbl(ArrayList(9)), 2)
                End If
                If ArrayList(10) <> "" Then '5m amt  
                    If Len(Trim(Throw_Total_Footer(10))) = 0 Then Throw_Total_Footer(10) = 0
                    Throw_Total_Footer(10) = RoundNumber(CDbl(Throw_Total_Footer(10)) + CDbl(ArrayList(10)), 2)
                End If

                If ArrayList(11) <> "" Then '6m qte  
                    If Len(Trim(Throw_Total_Footer(11))) = 0 Then Throw_Total_Footer(11) = 0
                    Throw_Total_Footer(11) = RoundNumber(CDbl(Throw_Total_Footer(11)) + CDbl(ArrayList(11)), 2)
                End If
                If ArrayList(12) <> "" Then '6m amt  
                    If Len(Trim(Throw_Total_Footer(12))) = 0 Then Throw_Total_Footer(12) = 0
                    Throw_Total_Footer(12) = RoundNumber(CDbl(Throw_Total_Footer(12)) + CDbl(ArrayList(12)), 2)
                End If

                If ArrayList(13) <> "" Then '7m qte  
                    If Len(Trim(Throw_Total_Footer(13))) = 0 Then Throw_Total_Footer(13) = 0
                    Throw_Total_Footer(13) = RoundNumber(CDbl(Throw_Total_Footer(13)) + CDbl(ArrayList(13)), 2)
                End If
                If ArrayList(14) <> "" Then '7m amt  
                    If Len(Trim(Throw_Total_Footer(14))) = 0 Then Throw_Total_Footer(14) = 0
                    Throw_Total_Footer(14) = RoundNumber(CDbl(Throw_Total_Footer(14)) + CDbl(ArrayList(14)), 2)
                End If

                If ArrayList(15) <> "" Then '8m qte  
                    If Len(Trim(Throw_Total_Footer(15))) = 0 Then Throw_Total_Footer(15) = 0
                    Throw_Total_Footer(15) = RoundNumber(CDbl(Throw_Total_Footer(15)) + CDbl(ArrayList(15)), 2)
                End If
                If ArrayList(16) <> "" Then '8m amt  
                    If Len(Trim(Throw_Total_Footer(16))) = 0 Then Throw_Total_Footer(16) = 0
                    Throw_Total_Footer(16) = RoundNumber(CDbl(Throw_Total_Footer(16)) + CDbl(ArrayList(16)), 2)
                End If

                If ArrayList(17) <> "" Then '9m qte  
                    If Len(Trim(Throw_Total_Footer(17))) = 0 Then Throw_Total_Footer(17) = 0
                    Throw_Total_Footer(17) = RoundNumber(CDbl(Throw_Total_Footer(17)) + CDbl(ArrayList(17)), 2)
                End If
                If ArrayList(18) <> "" Then '9m amt  
                    If Len(Trim(Throw_Total_Footer(18))) = 0 Then Throw_Total_Footer(18) = 0
                    Throw_Total_Footer(18) = RoundNumber(CDbl(Throw_Total_Footer(18)) + CDbl(ArrayList(18)), 2)
                End If

                If ArrayList(19) <> "" Then '10m qte  
                    If Len(Trim(Throw_Total_Footer(19))) = 0 Then Throw_Total_Footer(19) = 0
                    Throw_Total_Footer(19) = RoundNumber(CDbl(Throw_Total_Footer(19)) + CDbl(ArrayList(19)), 2)
                End If
                If ArrayList(20) <> "" Then '10m amt  
                    If Len(Trim(Throw_Total_Footer(20))) = 0 Then Throw_Total_Footer(20) = 0
                    Throw_Total_Footer(20) = RoundNumber(CDbl(Throw_Total_Footer(20)) + CDbl(ArrayList(20)), 2)
                End If

                If ArrayList(21) <> "" Then '11m qte  
                    If Len(Trim(Throw_Total_Footer(21))) = 0 Then Throw_Total_Footer(21) = 0
                    Throw_Total_Footer(21) = RoundNumber(CDbl(Throw_Total_Footer(21)) + CDbl(ArrayList(21)), 2)
                End If
                If ArrayList(22) <> "" Then '11m amt  
                    If Len(Trim(Throw_Total_Footer(22))) = 0 Then Throw_Total_Footer(22) = 0
                    Throw_Total_Footer(22) = RoundNumber(CDbl(Throw_Total_Footer(22)) + CDbl(ArrayList(22)), 2)
                End If

                If ArrayList(23) <> "" Then '12m qte  
                    If Len(Trim(Throw_Total_Footer(23))) = 0 Then Throw_Total_Footer(23) = 0
                    Throw_Total_Footer(23) = RoundNumber(CDbl(Throw_Total_Footer(23)) + CDbl(ArrayList(23)), 2)
                End If
                If ArrayList(24) <> "" Then '12m amt  
                    If Len(Trim(Throw_Total_Footer(24))) = 0 Then Throw_Total_Footer(24) = 0
                    Throw_Total_Footer(24) = RoundNumber(CDbl(Throw_Total_Footer(24)) + CDbl(ArrayList(24)), 2)
                End If

                ' Slot 25 collects total quantity and slot 26 total amount, summed over all
                ' children.
                If ArrayList(25) <> "" Then 'total qty
                    If Len(Trim(Throw_Total_Footer(25))) = 0 Then Throw_Total_Footer(25) = 0
                    Throw_Total_Footer(25) = RoundNumber(CDbl(Throw_Total_Footer(25)) + CDbl(ArrayList(25)), 2)
                End If
                If ArrayList(26) <> "" Then 'total amt
                    If Len(Trim(Throw_Total_Footer(26))) = 0 Then Throw_Total_Footer(26) = 0
                    Throw_Total_Footer(26) = RoundNumber(CDbl(Throw_Total_Footer(26)) + CDbl(ArrayList(26)), 2)
                End If

            End If

            ' Closed per child before the outer recordset advances, since a new one is opened for
            ' each child.
            mRs2.Close()
            mRs22.MoveNext()
        End While
        ' Without amounts the footer is compacted like a row: quantities move from slots 1, 3, ...
        ' 23 to slots 1 to 12, total quantity moves from 25 to 13, slots 14 to 26 are blanked and
        ' slot 0 is left as it was. QtyOnlyRow returns a new array, so writing back into
        ' Throw_Total_Footer does not disturb values still to be copied.
        If ReportFilters(5) <> "Y" Then
            Dim QtyFooter As String() = QtyOnlyRow(Throw_Total_Footer)
            For k As Integer = 1 To 26
                Throw_Total_Footer(k) = If(k <= 13, QtyFooter(k), "")
            Next
        End If
L1:
        ' Every exit lands here. mRs22 is Nothing when the early refresh exit jumps past its
        ' declaration, so it is closed only when it exists and is still open.
        If mRs22 IsNot Nothing AndAlso mRs22.State <> ADODB.ObjectStateEnum.adStateClosed Then mRs22.Close()

        ' Each run ends with reportAbort set to True and the bar hidden. The row loop stops as
        ' soon as reportAbort is True, so it must be False when a later run reaches its rows; this
        ' method never sets it to False.
        AppGlobals.tmpentercnt = True : AppGlobals.reportAbort = True : PrgressBar.Visible = False : Application.DoEvents() : Exit Sub


    End Sub

    ''' <summary>
    ''' Maps the full layout to the quantity-only one by keeping index 0 and copying element 2k-1
    ''' into slot k for k = 1 to 13. Example: cells 1, 3 and 25 (first month quantity, second month
    ''' quantity, total quantity) become cells 1, 2 and 13. RowValues therefore needs at least 26
    ''' entries.
    ''' </summary>
    Private Function QtyOnlyRow(ByVal RowValues As String()) As String()
        Dim QtyRow(13) As String
        QtyRow(0) = RowValues(0)
        For k As Integer = 1 To 13
            QtyRow(k) = RowValues(2 * k - 1)
        Next
        Return QtyRow
    End Function

End Class
