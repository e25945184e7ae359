' Builds an opening-stock report in a ListView with one row per item and one quantity column per
' master1 row of mastertype 11, at most 20, each optionally followed by an amount column. A first
' query supplies the column captions. A second query unions opening entries with earlier
' transactions, plus bundle rows when ReportFilters(8) is not "N", and returns one summed row per
' item and column code, ordered by item code. A single pass over that recordset fills a shared
' string buffer cell by cell, snapshots it into a ListViewItem on every row, and adds an item's
' last snapshot when the item code changes, with a final add after the loop. Cancellation goes
' through AppGlobals.reportAbort, and every exit path runs the AbortReportNow block.
Partial Public Class InvRepModule


#Region "Inventory/Stock-in-Hand Reports"
    ''' <summary>
    ''' ReportFilters is read by index. 0 selects the item scope (ALL, GROUP, ONE, SELECTED,
    ''' CATEGORY), 1 holds group names, and 2 holds the item or category name. 3 is the as-on date,
    ''' 5 is the master1 column used as the item caption, and 6 is the unit (Main, Alternate, Sub).
    ''' 7 set to "Y" adds amount columns, and 8 set to "N" drops the extra master1 restriction and
    ''' the bundle rows. ReportReload is written back so the caller can see that a build has
    ''' started.
    ''' </summary>
    Public Sub loadOpeningStockAlphabeticalColumnar(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim Master1 As MasterService = AppGlobals.MasterData
        Dim reccnt As Long


        ' When the refresh box is ticked and a build has already run, nothing is rebuilt. The
        ' flags are set so the row loop below stops at its next check, and control then falls
        ' through to AbortReportNow, which repeats the same steps.
        If RefreshReport.Checked = True And ReportReload = True Then

            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else
            ' Marks that a build has started, so a later call with the refresh box ticked takes
            ' the branch above instead of rebuilding.
            ReportReload = True


            LableHading.Text = "Opening Stock Alphabetical Columnar"


            ' Items and columns are both cleared first because later column positions are computed
            ' from Columns.Count. Leftover columns would shift the Total Stock index and the
            ' caption matching.
            MastList.Items.Clear()
            MastList.Columns.Clear()

            MastList.Refresh()


            BindReportHeading(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            Dim SqlQuery As String
            ' Each returned name becomes a column caption that is later matched by text against
            ' MasterCode2Name(mastercode2). Ordering by name fixes the left-to-right column order,
            ' and top 20 caps the number of data columns at 20, or 40 with amounts.
            SqlQuery = " select top 20 code,name as mc from master1 where mastertype = 11 order by name,code"

            Dim Mastertable As New ADODB.Recordset
            Mastertable = QueryExecutor.RunSqlQueryReturn(SqlQuery, 1)
            Dim FieldTempCount As Integer = 0
            Dim i As Integer = 0
            Dim VouFilter As String
            ' The two filters differ only in voucher type 39, which stays in the report when
            ' EnableJobWorkOut_JobTranfQty is set and is excluded otherwise.
            If InventorySettings.udtInvJobworkOutDet.EnableJobWorkOut_JobTranfQty = True Then

                VouFilter = "vchtype not in(12,13,26,27,30,31,32,36)"

            Else

                VouFilter = "vchtype not in(12,13,26,27,30,31,32,39,36)"
            End If

            ' With amounts on, each master contributes two captions, so 3 masters give NoCol = 6;
            ' with amounts off, they give 3.
            Dim NoCol As Integer
            If ReportFilters(7) = "Y" Then
                NoCol = Mastertable.RecordCount * 2
            Else
                NoCol = Mastertable.RecordCount
            End If
            ' tmmp(NoCol) has NoCol + 1 slots because VB array bounds are inclusive. The last slot
            ' stays empty, which is why the column loop below stops at Length - 2.
            Dim tmmp(NoCol) As String
            Dim tmpno(Mastertable.RecordCount) As String
            If Mastertable.RecordCount > 0 Then
                For inti As Integer = 0 To Mastertable.RecordCount - 1
                    If ReportFilters(7) = "Y" Then

                        tmmp(FieldTempCount) = Mastertable.Fields("mc").Value 'making column caption

                        ' The amount caption sits directly right of its quantity caption, which
                        ' the row loop relies on when it writes the amount into no(I1 + 1).
                        tmmp(FieldTempCount + 1) = Mastertable.Fields("mc").Value & "(Amt.)"

                        FieldTempCount += 2
                    Else
                        tmmp(FieldTempCount) = Mastertable.Fields("mc").Value 'making column caption

                        FieldTempCount += 1
                    End If
                    Mastertable.MoveNext()
                Next inti

            End If
            Mastertable.Close()
            BindReportHeading(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

            MastList.Columns.Add("Item Detail", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Main Unit", 100, HorizontalAlignment.Left)

            ' Adds exactly NoCol data columns starting at index 2. With 3 masters and amounts on,
            ' these are columns 2 to 7, Total Stock becomes column 8 and Total Amount column 9.
            For i = 0 To tmmp.Length - 2
                MastList.Columns.Add(tmmp(i), 100, HorizontalAlignment.Right)
            Next i

            MastList.Columns.Add("Total Stock", 100, HorizontalAlignment.Right)

            If ReportFilters(7) = "Y" Then
                MastList.Columns.Add("Total Amount", 100, HorizontalAlignment.Right)

            End If

            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True
            AutoSizeColumn("OpeningStockAlphabeticalColumnar", MastList)

            If AppGlobals.Comp_CompanyDateType = AC Then
                ' ReportFilters(3) must convert with CDate. Both branches show the same as-on date
                ' and differ only in how it is formatted.
                Lbl_Header2.Text = "Report As on : " & presentationAD(CDate(ReportFilters(3)))
            Else

                Lbl_Header2.Text = "Report As on : " & Format(CDate(ReportFilters(3)), "dd-MM-yyyy")
            End If

            ' The scope text mirrors the SQL filters built below. A scope value outside the five
            ' listed leaves the label unchanged.
            If ReportFilters(0) = "ALL" Then
                Lbl_Header4.Text = "All Items "
            ElseIf ReportFilters(0) = "GROUP" Then
                Lbl_Header4.Text = "Item Group : " & ReportFilters(1)
            ElseIf ReportFilters(0) = "ONE" Then
                Lbl_Header4.Text = "Item Name : " & ReportFilters(2)
            ElseIf ReportFilters(0) = "SELECTED" Then
                Lbl_Header4.Text = "Selected Items"
            ElseIf ReportFilters(0) = "CATEGORY" Then

                Lbl_Header4.Text = "Category Name : " & ReportFilters(2)
            End If

            ' ReportFilters(6) is both shown as the unit name here and used later to choose which
            ' summed quantity is read from each row.
            Lbl_Header3.Text = ReportFilters(6) & " Unit "

            ' no is the shared row buffer, and its slots line up with ListView column indices. Its
            ' upper bound is NoCol + 11, which lies past Total Amount at NoCol + 3, so every index
            ' written below is in range.
            Dim no(tmmp.Length + 10) As String
            Dim CountCol As Integer = 0
            Dim Item As New ListViewItem
            Dim tmpmastcode1 As Long
            Dim mainQTY As Double
            Dim TotalAmt As Double
            Dim MainTotalQty As Double
            Dim AltTotalQty As Double
            Dim SubTotalQty As Double
            Dim MainTotalValue As Double
            Dim AltTotalValue As Double
            Dim SubTotalValue As Double
            Dim I1 As Integer

            ' Both branches build the same shape: an inner UNION ALL of per-source sums grouped by
            ' item and column code, wrapped in an outer query that adds those sums again. The
            ' result has one row per item and column code, ordered by item code so that all rows
            ' of an item are consecutive.
            If ReportFilters(8) = "N" Then

                ' Opening figures come from masteropnitem rows with v1 >= 0. Their sums, aliased
                ' v, aqty, sqty and amt, are read later as mqty, aty1, sqty1 and amt1. The caption
                ' comes from the master1 column named in ReportFilters(5), and the unit name from
                ' the master whose code is stored in the item's v1.
                SqlQuery = "select mastercode1,mastercode2,Iname,unit,sum(v) as mqty,sum(aqty) as aty1,sum(sqty) as sqty1,sum(amt) as amt1 from (select mastercode1,(select " & ReportFilters(5) & " from master1 as m where m.code=masteropnitem.mastercode1) as Iname,"
                SqlQuery = SqlQuery & "(select name from master1 as ms where ms.code in (select v1 from master1 as m where m.code=masteropnitem.mastercode1))as unit,"
                SqlQuery = SqlQuery & " mastercode2,sum(v1) as v,sum(v2) as aqty,sum(v3) as sqty,sum(v4) as amt from masteropnitem where v1>=0"
                If ReportFilters(0) = "ALL" Then
                    SqlQuery = SqlQuery & ""
                ElseIf ReportFilters(0) = "GROUP" Then

                    ' The helper's output is placed directly before -1 inside the IN list, and the
                    ' subquery keeps items whose parentgrp is in that list.
                    SqlQuery = SqlQuery & " and Mastercode1 in (select code from master1 where parentgrp in (" & AddQuotesToEachWords(ReportFilters(1)) & "-1))"

                ElseIf ReportFilters(0) = "ONE" Then
                    ' The item name is resolved to a code with MasterName2Code, and the same call
                    ' is repeated in every source so that all unions cover the same item.
                    SqlQuery = SqlQuery & " and Mastercode1 = " & (Master1.MasterName2Code(ReportFilters(2), 6, 0)) & ""
                ElseIf ReportFilters(0) = "SELECTED" Then
                    ' TempSelectedItem is inserted as-is into the IN list, so its text has to form
                    ' a valid list of codes.
                    SqlQuery = SqlQuery & " and Mastercode1 in ( " & AppGlobals.TempSelectedItem & ") "
                ElseIf ReportFilters(0) = "CATEGORY" Then
                    SqlQuery = SqlQuery & " and Mastercode1 in (select mastercode from mastercategory where catecode = " & (Master1.MasterName2Code(ReportFilters(2), 121, 0)) & ")"
                End If
                ' Grouping each source by item and column code lets the outer query add opening
                ' and transaction figures for the same pair.
                SqlQuery = SqlQuery & " group by  mastercode1,mastercode2"

                SqlQuery = SqlQuery & " union all Select mastercode1,(select " & ReportFilters(5) & " from master1 as m where m.code=tran2.mastercode1) as Iname,"
                SqlQuery = SqlQuery & "(select name from master1 as ms where ms.code in (select v4 from tran2 as t where t.mastercode1=tran2.mastercode1)) as unit,"

                ' Transaction rows are limited by VouFilter, type<>4 and trantype=1. Every row of
                ' a voucher that has any line with adjrectype 25 or 8 and vchtype 9 or 2 is left
                ' out. The unit is the name of the master whose code appears in v4 of the item's
                ' tran2 rows.
                SqlQuery = SqlQuery & " mastercode2,sum(v145) as v ,sum(v146) as aqty,sum(v147) as sqty, sum(v19) as amt from tran2 where " & VouFilter & " and type<>4 and trantype=1 and vchcode not in(select vchcode from tran2 as t where t.adjrectype in(" & 25 & "," & 8 & ") and t.vchtype in(" & 9 & "," & 2 & "))"
                ' Only transactions strictly before the as-on date count, which matches the
                ' day-before date later passed to ItemCostingValue. The formatted date is
                ' concatenated without quotes, so its text form is what the database parses.
                SqlQuery = SqlQuery & " and dated<" & FormatDateTime(CDate(ReportFilters(3)), 0, False) & ""
                If ReportFilters(0) = "ALL" Then
                    SqlQuery = SqlQuery & ""
                ElseIf ReportFilters(0) = "GROUP" Then

                    SqlQuery = SqlQuery & " and  Mastercode1 in (select code from master1 where parentgrp in (" & AddQuotesToEachWords(ReportFilters(1)) & "-1))"

                ElseIf ReportFilters(0) = "ONE" Then
                    SqlQuery = SqlQuery & " and Mastercode1 = " & (Master1.MasterName2Code(ReportFilters(2), 6, 0)) & ""
                ElseIf ReportFilters(0) = "SELECTED" Then
                    SqlQuery = SqlQuery & " and Mastercode1 in ( " & AppGlobals.TempSelectedItem & ") "
                ElseIf ReportFilters(0) = "CATEGORY" Then
                    SqlQuery = SqlQuery & " and Mastercode1 in (select mastercode from mastercategory where catecode = " & (Master1.MasterName2Code(ReportFilters(2), 121, 0)) & ")"
                End If

                ' The final order by mastercode1 is what the row loop depends on. The loop emits
                ' an item only when the item code changes, so unsorted rows would split one item
                ' across several list rows.
                SqlQuery = SqlQuery & " group by mastercode1,mastercode2) as v group by  Iname,unit,mastercode1,mastercode2 order by mastercode1,mastercode2"

            Else

                SqlQuery = "select mastercode1,mastercode2,Iname,unit,sum(v) as mqty,sum(aqty) as aty1,sum(sqty) as sqty1,sum(amt) as amt1 from (select mastercode1,(select " & ReportFilters(5) & " from master1 as m where m.code=masteropnitem.mastercode1) as Iname,"
                SqlQuery = SqlQuery & "(select name from master1 as ms where ms.code in (select v1 from master1 as m where m.code=masteropnitem.mastercode1))as unit,"
                ' This branch restricts every source to master1 items with mastertype 6, b18 = -1
                ' and v45 <> 4, and adds a third source below.
                SqlQuery = SqlQuery & " mastercode2,sum(v1) as v,sum(v2) as aqty,sum(v3) as sqty,sum(v4) as amt from masteropnitem where v1>=0 and mastercode1 in(select code from master1 where mastertype=6 and b18=-1 and v45<>4)"
                If ReportFilters(0) = "ALL" Then
                    SqlQuery = SqlQuery & ""
                ElseIf ReportFilters(0) = "GROUP" Then

                    SqlQuery = SqlQuery & " and Mastercode1 in (select code from master1 where parentgrp in (" & AddQuotesToEachWords(ReportFilters(1)) & "-1))"

                ElseIf ReportFilters(0) = "ONE" Then
                    SqlQuery = SqlQuery & " and Mastercode1 = " & (Master1.MasterName2Code(ReportFilters(2), 6, 0)) & ""
                ElseIf ReportFilters(0) = "SELECTED" Then
                    SqlQuery = SqlQuery & " and Mastercode1 in ( " & AppGlobals.TempSelectedItem & ") "
                ElseIf ReportFilters(0) = "CATEGORY" Then
                    SqlQuery = SqlQuery & " and Mastercode1 in (select mastercode from mastercategory where catecode = " & (Master1.MasterName2Code(ReportFilters(2), 121, 0)) & ")"
                End If
                SqlQuery = SqlQuery & " group by  mastercode1,mastercode2"

                SqlQuery = SqlQuery & " union all Select mastercode1,(select " & ReportFilters(5) & " from master1 as m where m.code=tran2.mastercode1) as Iname,"
                SqlQuery = SqlQuery & "(select name from master1 as ms where ms.code in (select v4 from tran2 as t where t.mastercode1=tran2.mastercode1)) as unit,"

                SqlQuery = SqlQuery & " mastercode2,sum(v145) as v ,sum(v146) as aqty,sum(v147) as sqty, sum(v19) as amt from tran2 where " & VouFilter & " and type<>4 and trantype=1 and vchcode not in(select vchcode from tran2 as t where t.adjrectype in(" & 25 & "," & 8 & ") and t.vchtype in(" & 9 & "," & 2 & ")) and mastercode1 in(select code from master1 where mastertype=6 and b18=-1 and v45<>4) "
                SqlQuery = SqlQuery & " and dated<" & FormatDateTime(CDate(ReportFilters(3)), 0, False) & ""
                If ReportFilters(0) = "ALL" Then
                    SqlQuery = SqlQuery & ""
                ElseIf ReportFilters(0) = "GROUP" Then

                    SqlQuery = SqlQuery & " and  Mastercode1 in (select code from master1 where parentgrp in (" & AddQuotesToEachWords(ReportFilters(1)) & "-1))"

                ElseIf ReportFilters(0) = "ONE" Then
                    SqlQuery = SqlQuery & " and Mastercode1 = " & (Master1.MasterName2Code(ReportFilters(2), 6, 0)) & ""
                ElseIf ReportFilters(0) = "SELECTED" Then
                    SqlQuery = SqlQuery & " and Mastercode1 in ( " & AppGlobals.TempSelectedItem & ") "
                ElseIf ReportFilters(0) = "CATEGORY" Then
                    SqlQuery = SqlQuery & " and Mastercode1 in (select mastercode from mastercategory where catecode = " & (Master1.MasterName2Code(ReportFilters(2), 121, 0)) & ")"
                End If
                SqlQuery = SqlQuery & " group by mastercode1,mastercode2"

                ' Bundle rows map griditemcode to the item and mccode to the column code. They
                ' count only for vouchers that have a tran2 row with rectype<>16 and trantype=1,
                ' and the voucher exclusion is the same as for tran2.
                SqlQuery = SqlQuery & " union all Select griditemcode as mastercode1,(select " & ReportFilters(5) & " from master1 as m where m.code=masterbundle.griditemcode) as Iname,"
                SqlQuery = SqlQuery & "(select name from master1 as ms where ms.code=masterbundle.mainunit) as unit,"

                SqlQuery = SqlQuery & " mccode as mastercode2,sum(mainqty) as v ,sum(altqty) as aqty,sum(subqty) as sqty, sum(GrdTag_GrdAmount) as amt from masterbundle where " & VouFilter & " and vchcode in(select vchcode from tran2 as t where t.rectype<>16 and t.trantype=1) and vchcode not in(select vchcode from tran2 as t where t.adjrectype in(" & 25 & "," & 8 & ") and t.vchtype in(" & 9 & "," & 2 & ")) and griditemcode in(select code from master1 where mastertype=6 and b18=-1 and v45<>4)"
                SqlQuery = SqlQuery & " and dated<" & FormatDateTime(CDate(ReportFilters(3)), 0, False) & ""
                If ReportFilters(0) = "ALL" Then
                    SqlQuery = SqlQuery & ""
                ElseIf ReportFilters(0) = "GROUP" Then

                    SqlQuery = SqlQuery & " and  griditemcode in (select code from master1 where parentgrp in (" & AddQuotesToEachWords(ReportFilters(1)) & "-1))"

                ElseIf ReportFilters(0) = "ONE" Then
                    SqlQuery = SqlQuery & " and griditemcode = " & (Master1.MasterName2Code(ReportFilters(2), 6, 0)) & ""
                ElseIf ReportFilters(0) = "SELECTED" Then
                    SqlQuery = SqlQuery & " and griditemcode in ( " & AppGlobals.TempSelectedItem & ") "
                ElseIf ReportFilters(0) = "CATEGORY" Then
                    SqlQuery = SqlQuery & " and griditemcode in (select mastercode from mastercategory where catecode = " & (Master1.MasterName2Code(ReportFilters(2), 121, 0)) & ")"
                End If
                ' Bundle rows are also grouped by mainunit, which names their unit. The outer
                ' query folds them into the same item and column code totals as the other two
                ' sources.
                SqlQuery = SqlQuery & " group by griditemcode,mccode,mainunit) as v group by  Iname,unit,mastercode1,mastercode2 order by mastercode1,mastercode2"

            End If

            ' tmpmastcode1 starts at a value meaning "no item yet". On the first row this prevents
            ' resetting totals and adding the empty initial Item.
            tmpmastcode1 = 999999999999999999
            Dim rsData As New ADODB.Recordset
            rsData = QueryExecutor.RunSqlQueryReturn(SqlQuery, 1)
            ' reccnt starts at 1 so the progress value reaches 100 on the last row; with 4 rows it
            ' shows 25, 50, 75 and 100.
            reccnt = 1
            MainTotalValue = 0
            AltTotalValue = 0
            SubTotalValue = 0
            MainTotalQty = 0
            AltTotalQty = 0
            SubTotalQty = 0
            If rsData.RecordCount > 0 Then

                Do While rsData.EOF = False
                    ' reportAbort is read on every row. This method never sets it False, so it has
                    ' to be cleared elsewhere before a run, or the loop stops on its first row.
                    ' The jump skips the rsData.Close below, which is why the recordset is closed
                    ' here, and the item being built is not added.
                    If AppGlobals.reportAbort = True Then
                        rsData.Close()
                        GoTo AbortReportNow

                    End If

                    PrgressBar.Value = reccnt / rsData.RecordCount * 100

                    reccnt = reccnt + 1


                    ' Subgrand Total
                    If (tmpmastcode1 <> 999999999999999999 And tmpmastcode1 = rsData.Fields.Item("mastercode1").Value) Then
                        ' For the same item as the previous row, the code is set to -850 so the
                        ' test below sees a change. This row's cell is then written into the
                        ' existing buffer, and the real code is restored right after.
                        tmpmastcode1 = -850
                    Else

                        ' A new item begins after at least one earlier row. Totals and buffer
                        ' slots 0 to tmmp.Length are cleared, and the previous item's last
                        ' snapshot, which holds all its filled columns, is added to the list.
                        If tmpmastcode1 <> 999999999999999999 Then
                            MainTotalQty = 0
                            MainTotalValue = 0
                            AltTotalValue = 0
                            SubTotalValue = 0
                            AltTotalQty = 0
                            SubTotalQty = 0
                            For i = 0 To tmmp.Length
                                no(i) = ""
                            Next

                            MastList.Items.Add(Item)
                        End If

                    End If

                    'End Subgrand Total

                    If (tmpmastcode1 = 999999999999999999 Or tmpmastcode1 <> rsData.Fields.Item("mastercode1").Value) Then
                        ' From here on tmpmastcode1 equals the current item code. Each
                        ' "tmpmastcode1 <> mastercode1" test inside this block is therefore false,
                        ' and the totals always take the accumulating branch.
                        tmpmastcode1 = rsData.Fields.Item("mastercode1").Value

                        If IsDBNull(rsData.Fields.Item("Iname").Value) = False Then
                            no(0) = rsData.Fields.Item("Iname").Value
                        Else
                            no(0) = ""
                        End If

                        ' A null unit leaves no(1) as it was; for a new item it was cleared just
                        ' above.
                        If IsDBNull(rsData.Fields.Item("unit").Value) = False Then
                            no(1) = rsData.Fields.Item("unit").Value
                        End If

                        ' Amount mode scans up to Count - 2, leaving out Total Amount, while
                        ' quantity mode scans up to Count - 1. Columns match by caption against
                        ' the name of mastercode2. A column code with no matching caption adds
                        ' nothing to cells or totals, and a name shared by two columns fills both
                        ' and is counted twice.
                        If ReportFilters(7) = "Y" Then
                            For I1 = 2 To MastList.Columns.Count - 2
                                If MastList.Columns(I1).Text = Master1.MasterCode2Name(rsData.Fields.Item("mastercode2").Value) Then
                                    If ReportFilters(6) = "Main" Then

                                        ' Cells show the absolute quantity, but the total adds the
                                        ' signed value; quantities of 10 and -4 display as 10 and
                                        ' 4 while MainTotalQty becomes 6.
                                        If rsData.Fields.Item("mqty").Value > 0 Then
                                            no(I1) = DisplayDigitType(rsData.Fields.Item("mqty").Value, InventorySettings.QtyDecimal)
                                        Else
                                            no(I1) = DisplayDigitType(rsData.Fields.Item("mqty").Value * -1, InventorySettings.QtyDecimal)
                                        End If

                                        'For Total Stock In Qty
                                        If tmpmastcode1 <> rsData.Fields.Item("mastercode1").Value Then
                                            MainTotalQty = 0
                                        Else
                                            MainTotalQty = MainTotalQty + DisplayDigitType(rsData.Fields.Item("mqty").Value, InventorySettings.QtyDecimal)
                                        End If
                                        'End- Total Stock In Qty

                                        no(I1 + 1) = Master1.ItemCostingValue(rsData.Fields.Item("mastercode1").Value, rsData.Fields.Item("mastercode2").Value, DateAdd(DateInterval.Day, -1, CDate(ReportFilters(3))))
                                        'For Total Stock In Amount
                                        If tmpmastcode1 <> rsData.Fields.Item("mastercode1").Value Then
                                            MainTotalValue = 0
                                        Else
                                            ' The amount cell right of the matched quantity holds
                                            ' ItemCostingValue for this item and column code as of
                                            ' the day before the as-on date. Its text is converted
                                            ' back to a number when it is added to MainTotalValue.
                                            MainTotalValue = MainTotalValue + no(I1 + 1)
                                        End If
                                        'End- Total Stock In Amount


                                    ElseIf ReportFilters(6) = "Alternate" Then


                                        ' Alternate mode repeats the main logic with aty1 and
                                        ' AltQtyDecimal, accumulating into AltTotalQty and
                                        ' AltTotalValue.
                                        If rsData.Fields.Item("aty1").Value > 0 Then
                                            no(I1) = DisplayDigitType(rsData.Fields.Item("aty1").Value, InventorySettings.AltQtyDecimal)
                                        Else
                                            no(I1) = DisplayDigitType(rsData.Fields.Item("aty1").Value * -1, InventorySettings.AltQtyDecimal)
                                        End If

                                        'For Total Stock In AQty
                                        If tmpmastcode1 <> rsData.Fields.Item("mastercode1").Value Then
                                            AltTotalQty = 0
                                        Else
                                            AltTotalQty = AltTotalQty + DisplayDigitType(rsData.Fields.Item("aty1").Value, InventorySettings.AltQtyDecimal)
                                        End If
                                        'End- Total Stock In AQty

                                        no(I1 + 1) = Master1.ItemCostingValue(rsData.Fields.Item("mastercode1").Value, rsData.Fields.Item("mastercode2").Value, DateAdd(DateInterval.Day, -1, CDate(ReportFilters(3))))

                                        'For Total Stock In AAmount
                                        If tmpmastcode1 <> rsData.Fields.Item("mastercode1").Value Then
                                            AltTotalValue = 0
                                        Else
                                            AltTotalValue = AltTotalValue + no(I1 + 1)
                                        End If
                                        'End- Total Stock In AAmount


                                    ElseIf ReportFilters(6) = "Sub" Then

                                        ' Sub mode uses sqty1 and SubUnitDecimal with SubTotalQty
                                        ' and SubTotalValue. Any other value of ReportFilters(6)
                                        ' writes no cells.
                                        If rsData.Fields.Item("sqty1").Value > 0 Then
                                            no(I1) = DisplayDigitType(rsData.Fields.Item("sqty1").Value, InventorySettings.SubUnitDecimal)
                                        Else
                                            no(I1) = DisplayDigitType(rsData.Fields.Item("sqty1").Value * -1, InventorySettings.SubUnitDecimal)
                                        End If

                                        'For Total Stock In SQty
                                        If tmpmastcode1 <> rsData.Fields.Item("mastercode1").Value Then
                                            SubTotalQty = 0
                                        Else
                                            SubTotalQty = SubTotalQty + DisplayDigitType(rsData.Fields.Item("sqty1").Value, InventorySettings.SubUnitDecimal)
                                        End If
                                        'End- Total Stock In SQty


                                        no(I1 + 1) = Master1.ItemCostingValue(rsData.Fields.Item("mastercode1").Value, rsData.Fields.Item("mastercode2").Value, DateAdd(DateInterval.Day, -1, CDate(ReportFilters(3))))
                                        'For Total Stock In SAmount
                                        If tmpmastcode1 <> rsData.Fields.Item("mastercode1").Value Then
                                            SubTotalValue = 0
                                        Else
                                            SubTotalValue = SubTotalValue + no(I1 + 1)
                                        End If
                                        'End- Total Stock In SAmount

                                    End If

                                End If
                            Next I1
                        Else
                            ' Without amount columns only quantity cells are written, and the
                            ' value totals are never accumulated in this mode.
                            For I1 = 2 To MastList.Columns.Count - 1
                                If MastList.Columns(I1).Text = Master1.MasterCode2Name(rsData.Fields.Item("mastercode2").Value) Then
                                    If ReportFilters(6) = "Main" Then

                                        If rsData.Fields.Item("mqty").Value > 0 Then
                                            no(I1) = DisplayDigitType(rsData.Fields.Item("mqty").Value, InventorySettings.QtyDecimal)
                                        Else
                                            no(I1) = DisplayDigitType(rsData.Fields.Item("mqty").Value * -1, InventorySettings.QtyDecimal)
                                        End If

                                        'For Total Stock In Qty
                                        If tmpmastcode1 <> rsData.Fields.Item("mastercode1").Value Then
                                            MainTotalQty = 0
                                        Else
                                            MainTotalQty = MainTotalQty + DisplayDigitType(rsData.Fields.Item("mqty").Value, InventorySettings.QtyDecimal)
                                        End If
                                        'End- Total Stock In Qty


                                    ElseIf ReportFilters(6) = "Alternate" Then


                                        If rsData.Fields.Item("aty1").Value > 0 Then
                                            no(I1) = DisplayDigitType(rsData.Fields.Item("aty1").Value, InventorySettings.AltQtyDecimal)
                                        Else
                                            no(I1) = DisplayDigitType(rsData.Fields.Item("aty1").Value * -1, InventorySettings.AltQtyDecimal)
                                        End If

                                        'For Total Stock In AQty
                                        If tmpmastcode1 <> rsData.Fields.Item("mastercode1").Value Then
                                            AltTotalQty = 0
                                        Else
                                            AltTotalQty = AltTotalQty + DisplayDigitType(rsData.Fields.Item("aty1").Value, InventorySettings.AltQtyDecimal)
                                        End If
                                        'End- Total Stock In AQty

                                    ElseIf ReportFilters(6) = "Sub" Then

                                        If rsData.Fields.Item("sqty1").Value > 0 Then
                                            no(I1) = DisplayDigitType(rsData.Fields.Item("sqty1").Value, InventorySettings.SubUnitDecimal)
                                        Else
                                            no(I1) = DisplayDigitType(rsData.Fields.Item("sqty1").Value * -1, InventorySettings.SubUnitDecimal)
                                        End If

                                        'For Total Stock In SQty
                                        If tmpmastcode1 <> rsData.Fields.Item("mastercode1").Value Then
                                            SubTotalQty = 0
                                        Else
                                            SubTotalQty = SubTotalQty + DisplayDigitType(rsData.Fields.Item("sqty1").Value, InventorySettings.SubUnitDecimal)
                                        End If
                                        'End- Total Stock In SQty

                                    End If

                                End If
                            Next I1
                        End If


                        ' The running totals are rounded with the same decimals as the cells, and
                        ' the amount with the currency decimal places. Because they grow with each
                        ' row of the item, the item's last snapshot carries its full total.
                        If ReportFilters(6) = "Main" Then
                            mainQTY = DisplayDigitType(MainTotalQty, InventorySettings.QtyDecimal)
                            TotalAmt = CurrDisplay(MainTotalValue, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                        ElseIf ReportFilters(6) = "Alternate" Then
                            mainQTY = DisplayDigitType(AltTotalQty, InventorySettings.AltQtyDecimal)
                            TotalAmt = CurrDisplay(AltTotalValue, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                        ElseIf ReportFilters(6) = "Sub" Then
                            mainQTY = DisplayDigitType(SubTotalQty, InventorySettings.SubUnitDecimal)
                            TotalAmt = CurrDisplay(SubTotalValue, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)

                        End If

                        ' Total Stock is the second-to-last column when amounts are shown and the
                        ' last column otherwise; 10 columns give index 8, and 6 columns give index
                        ' 5.
                        If ReportFilters(7) = "Y" Then
                            CountCol = MastList.Columns.Count - 2
                        Else
                            CountCol = MastList.Columns.Count - 1
                        End If

                        ' The total is shown without its sign, like the cells, so a net of -3
                        ' displays as 3.
                        If mainQTY < 0 Then
                            no(CountCol) = DisplayDigitType(mainQTY * -1, If(ReportFilters(6) = "Alternate", InventorySettings.AltQtyDecimal, If(ReportFilters(6) = "Sub", InventorySettings.SubUnitDecimal, InventorySettings.QtyDecimal)))
                        Else
                            no(CountCol) = DisplayDigitType(mainQTY, If(ReportFilters(6) = "Alternate", InventorySettings.AltQtyDecimal, If(ReportFilters(6) = "Sub", InventorySettings.SubUnitDecimal, InventorySettings.QtyDecimal)))
                        End If


                        If ReportFilters(7) = "Y" Then
                            ' Only amount mode has a slot for the total amount, directly right of
                            ' Total Stock.
                            no(CountCol + 1) = CurrDisplay(TotalAmt, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                        End If
                    End If

                    If tmpmastcode1 <> rsData.Fields.Item("mastercode1").Value Then
                        For i = 0 To tmmp.Length Step 1
                            no(i) = ""
                        Next
                        MastList.Items.Add(Item)
                    End If
                    ' Every row builds a fresh ListViewItem from the buffer as it stands. For an
                    ' item with several column codes, only the last snapshot is complete; earlier
                    ' ones are replaced by this assignment on the next row and never added.
                    Item = New ListViewItem(no)
                    ' The Tag is a semicolon-separated string holding StockLedgerItemWiseOpen, the
                    ' item name, the as-on date, the caption column and flags. The five variants
                    ' differ only in the four Y/N slots after ReportFilters(8), one slot per
                    ' setting checked here.
                    If InventorySettings.SerialNoWiseDetails = True Then
                        Item.Tag = "StockLedgerItemWiseOpen" & ";" & rsData.Fields("Iname").Value & ";" & "ALL" & ";" & "" & ";" & "" & ";" & BindParameter("") & ";" & ReportFilters(3) & ";" & ReportFilters(5) & ";" & "Y" & ";" & "Y" & ";" & "Y" & ";" & ReportFilters(7) & ";" & "N" & ";" & ReportFilters(8) & ";" & "Y" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "Y" & ";"

                    End If
                    ' Each enabled setting overwrites Tag in turn, so when several are enabled the
                    ' last one wins: MRP over batch, batch over parameter, and parameter over
                    ' serial.
                    If InventorySettings.ParameterDetails = True Then
                        Item.Tag = "StockLedgerItemWiseOpen" & ";" & rsData.Fields("Iname").Value & ";" & "ALL" & ";" & "" & ";" & "" & ";" & BindParameter("") & ";" & ReportFilters(3) & ";" & ReportFilters(5) & ";" & "Y" & ";" & "Y" & ";" & "Y" & ";" & ReportFilters(7) & ";" & "N" & ";" & ReportFilters(8) & ";" & "N" & ";" & "Y" & ";" & "N" & ";" & "N" & ";" & "Y" & ";"
                    End If
                    If InventorySettings.EnableBatch = True Then
                        Item.Tag = "StockLedgerItemWiseOpen" & ";" & rsData.Fields("Iname").Value & ";" & "ALL" & ";" & "" & ";" & "" & ";" & BindParameter("") & ";" & ReportFilters(3) & ";" & ReportFilters(5) & ";" & "Y" & ";" & "Y" & ";" & "Y" & ";" & ReportFilters(7) & ";" & "N" & ";" & ReportFilters(8) & ";" & "N" & ";" & "N" & ";" & "Y" & ";" & "N" & ";" & "Y" & ";"
                    End If
                    If InventorySettings.MRPWiseDetails = True Then
                        Item.Tag = "StockLedgerItemWiseOpen" & ";" & rsData.Fields("Iname").Value & ";" & "ALL" & ";" & "" & ";" & "" & ";" & BindParameter("") & ";" & ReportFilters(3) & ";" & ReportFilters(5) & ";" & "Y" & ";" & "Y" & ";" & "Y" & ";" & ReportFilters(7) & ";" & "N" & ";" & ReportFilters(8) & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "Y" & ";" & "Y" & ";"
                    End If

                    ' When none of the four settings is enabled, all four slots are N.
                    If InventorySettings.SerialNoWiseDetails = False And InventorySettings.ParameterDetails = False And InventorySettings.EnableBatch = False And InventorySettings.MRPWiseDetails = False Then
                        Item.Tag = "StockLedgerItemWiseOpen" & ";" & rsData.Fields("Iname").Value & ";" & "ALL" & ";" & "" & ";" & "" & ";" & BindParameter("") & ";" & ReportFilters(3) & ";" & ReportFilters(5) & ";" & "Y" & ";" & "Y" & ";" & "Y" & ";" & ReportFilters(7) & ";" & "N" & ";" & ReportFilters(8) & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "Y" & ";"
                    End If

                    rsData.MoveNext()
                Loop
                ' The loop adds an item only when the next item starts, so the last item's
                ' snapshot is added here.
                MastList.Items.Add(Item)
                For i = 0 To tmmp.Length Step 1
                    no(i) = ""
                Next
            End If
            ' Reached on normal completion or when the recordset is empty. An abort closes the
            ' recordset inside the loop and jumps past this line.
            rsData.Close()
        End If

AbortReportNow:
        ' Every path ends here: the refresh branch, a finished build and an abort. It leaves
        ' reportAbort True and hides the progress bar, and DoEvents lets pending window messages
        ' run before returning.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()

    End Sub

#End Region

End Class
