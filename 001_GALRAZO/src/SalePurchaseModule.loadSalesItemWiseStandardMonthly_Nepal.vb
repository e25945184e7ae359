' Builds a monthly item-wise sales grid in MastList. Each row is one item and unit pair that
' passes the item, cost-centre and account filters in ReportFilters. It gets a quantity column for
' each month of the period in slots 9 and 10, an amount column per month when slot 13 is Y, and
' closing total columns. One grouped query lists the item and unit rows; for each row and each
' month, a second query sums that month's quantities and amounts split by voucher type 9 and 3.
' The sums go into fixed per-month variables, are placed into cells by matching column header
' text, and are added into Throw_Total_Footer at the same column indexes. ReportReload,
' reportAbort and tmpentercnt let a second call with Refresh ticked stop the report instead of
' starting another load.
Partial Public Class SalePurchaseModule

    ''' <summary>
    ''' ReportFilters slots read here: 0-2 item selection, 3-5 account, 6-8 cost centre (MC), 9 and
    ''' 10 the date range, 11 the master1 column shown as the item name, 12 the unit column, 13 the
    ''' Amount flag, and 14 the amount source.
    ''' </summary>
    Public Sub loadSalesItemWiseStandardMonthly_Nepal(ByRef LableHading As Windows.Forms.Label, ByRef PrgressBar As System.Windows.Forms.ProgressBar, ByRef MastList As System.Windows.Forms.ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As System.Windows.Forms.Label, ByRef Lbl_Header3 As System.Windows.Forms.Label, ByRef Lbl_Header4 As System.Windows.Forms.Label, ByRef Lbl_Header5 As System.Windows.Forms.Label, ByRef Lbl_Footer1 As System.Windows.Forms.Label, ByRef Lbl_Footer2 As System.Windows.Forms.Label, ByRef Lbl_Footer3 As System.Windows.Forms.Label, ByRef Lbl_Footer4 As System.Windows.Forms.Label, ByRef SelectedMaster() As String, ByRef RefreshReport As Windows.Forms.CheckBox, ByRef ReportReload As Boolean)
        Dim icnt As Long
        ' With Refresh ticked and a load already done, the call only raises the abort flags and
        ' hides the bar, so the rows already in MastList stay.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            Exit Sub
        Else
            ' Set before loading, so the next call with Refresh ticked takes the exit above.
            ReportReload = True
        End If
        LableHading.Text = "Item Wise Sales (Monthly)"
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()
        Lblrefresh(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)


        ' The tests are independent Ifs on one slot; a mode matching none of them leaves the label
        ' as Lblrefresh left it.
        If ReportFilters(0) = "ONE" Then
            Lbl_Header2.Text = "Item Name : " & ReportFilters(2)
        End If
        If ReportFilters(0) = "GROUP" Then
            Lbl_Header2.Text = "Item Group : " & ReportFilters(1)
        End If
        If ReportFilters(0) = "ALL" Then
            Lbl_Header2.Text = "Item : All Items "
        End If
        If ReportFilters(0) = "SELECTED" Then
            Lbl_Header2.Text = "Item : Selected"
        End If
        If ReportFilters(0) = "CATEGORY" Then
            Lbl_Header2.Text = "CAategory Name : " & ReportFilters(2)
        End If
        If ReportFilters(3) = "ONE" Then
            Lbl_Header4.Text = "Account Name : " & ReportFilters(5)
        End If
        If ReportFilters(3) = "GROUP" Then
            Lbl_Header4.Text = "Account Group : " & ReportFilters(4)
        End If
        If ReportFilters(3) = "ALL" Then
            Lbl_Header4.Text = "Account : All Accounts "
        End If
        If ReportFilters(3) = "SELECTED" Then
            Lbl_Header4.Text = "Account : Selected"
        End If
        If ReportFilters(3) = "CATEGORY" Then
            Lbl_Header4.Text = "Account Category : " & ReportFilters(5)
        End If
        If ReportFilters(6) = "ONE" Then
            Lbl_Header3.Text = "MC Name : " & ReportFilters(8)
        End If
        If ReportFilters(6) = "GROUP" Then
            Lbl_Header3.Text = "MC Group : " & ReportFilters(7)
        End If
        If ReportFilters(6) = "ALL" Then
            Lbl_Header3.Text = "MC : All MCs "
        End If
        If ReportFilters(6) = "SELECTED" Then
            Lbl_Header3.Text = "MC : Selected"
        End If

        ' The header shows slots 9 and 10 as given; the conversions below are only used to build
        ' the month list.
        Lbl_Header5.Text = "From : " & ReportFilters(9) & " To : " & ReportFilters(10)
        Dim R1 As Date
        Dim R2 As Date
        ' The two ends go through different helpers before getFinancialMonthRange turns them into
        ' the months to report.
        R1 = getDateStringFromStructureDate(ReportFilters(9))
        R2 = getDateFromStructureDateString(ReportFilters(10))

        Dim FinalAccClosing As String
        Dim FinalAccClosingArry() As String
        FinalAccClosing = getFinancialMonthRange(R1, R2)
        ' The month range comes back as one string separated by ';'. Entries equal to "-1" are
        ' skipped below.
        FinalAccClosingArry = Split(FinalAccClosing, ";")
        ' FinalAccCArr holds column headings packed from index 0, with two per month when amounts
        ' are on, so its 25 slots fit 12 months of Qty and Amt. FinalAccDate keeps each month name
        ' at its own position in the split list, so skipped entries leave empty gaps.
        Dim FinalAccCArr(24) As String
        Dim FinalAccDate(12) As String
        Dim HeadingCount As Integer
        HeadingCount = 0
        ' Example: a split of three entries with the middle one "-1" and slot 13 set to Y gives
        ' FinalAccDate names at 0 and 2 with index 1 empty. FinalAccCArr then holds four headings
        ' at 0-3, in the order Qty, Amt, Qty, Amt.
        For cnt As Integer = 0 To UBound(FinalAccClosingArry)
            If FinalAccClosingArry(cnt) <> "-1" Then
                FinalAccDate(cnt) = getMonthFromNo(FinalAccClosingArry(cnt))
                ' The " Qty." and " Amt." suffixes must match the header texts tested in the cell
                ' loop, or those columns stay blank and get no footer total.
                FinalAccCArr(HeadingCount) = getMonthFromNo(FinalAccClosingArry(cnt)) & " Qty."
                HeadingCount = HeadingCount + 1
                If ReportFilters(13) = "Y" Then
                    FinalAccCArr(HeadingCount) = getMonthFromNo(FinalAccClosingArry(cnt)) & " Amt."
                    HeadingCount = HeadingCount + 1

                End If
            End If
        Next
        ' Column order is item name, unit, month headings, Total Qty and Total Amt. Cell positions
        ' below come from finding this header text, so the order here sets where every value and
        ' footer total lands.
        MastList.Columns.Add("Item Name", 330, HorizontalAlignment.Left)

        If ReportFilters(12) = "Main" Then
            MastList.Columns.Add("Main Unit", 90, HorizontalAlignment.Left)
        End If
        If ReportFilters(12) = "Alternate" Then
            MastList.Columns.Add(" Alt Unit", 90, HorizontalAlignment.Left)
        End If
        If ReportFilters(12) = "Sub" Then
            MastList.Columns.Add(" Sub Unit", 90, HorizontalAlignment.Left)
        End If
        ' Unused heading slots hold Nothing, and an empty string also equals Nothing in a VB
        ' string comparison, so neither adds a column.
        For acXX As Integer = 0 To UBound(FinalAccCArr)
            If FinalAccCArr(acXX) <> Nothing Then
                MastList.Columns.Add(FinalAccCArr(acXX), 120, HorizontalAlignment.Right)
            End If
        Next

        MastList.Columns.Add("Total Qty", 120, HorizontalAlignment.Right)

        If ReportFilters(13) = "Y" Then
            MastList.Columns.Add("Total Amt", 70, HorizontalAlignment.Right)
        End If

        ' Runs once all columns exist, so it sees the final column set.
        setJustificationStructure(MastList)
        Dim pos As Integer = 0
        With MastList
            .View = View.Details
            .GridLines = True
            .FullRowSelect = True
        End With
        ' One array of 101 cells is reused for every row, so the cell loop blanks it before each
        ' row is filled.
        Dim AllColString(100) As String
        ' Paired with EndUpdate on both the abort exit and the normal end, so the list is never
        ' left with updates suspended.
        MastList.BeginUpdate()
        With MastList
            .View = View.Details
            .GridLines = True
            .FullRowSelect = True
            ' One quantity and one amount per month name. They are reset for every item row and
            ' filled by the month loop only for months in the range.
            Dim Shrawan_TQ As Double = 0.0
            Dim Shrawan_TA As Double = 0.0
            Dim Bhadra_TQ As Double = 0.0
            Dim Bhadra_TA As Double = 0.0
            Dim Aswin_TQ As Double = 0.0
            Dim Aswin_TA As Double = 0.0
            Dim Kartik_TQ As Double = 0.0
            Dim Kartik_TA As Double = 0.0
            Dim mansir_TQ As Double = 0.0
            Dim mansir_TA As Double = 0.0
            Dim paush_TQ As Double = 0.0
            Dim paush_TA As Double = 0.0
            Dim magh_TQ As Double = 0.0
            Dim magh_TA As Double = 0.0
            Dim falgun_TQ As Double = 0.0
            Dim falgun_TA As Double = 0.0
            Dim chaitra_TQ As Double = 0.0
            Dim chaitra_TA As Double = 0.0
            Dim baishakh_TQ As Double = 0.0
            Dim baishakh_TA As Double = 0.0
            Dim jestha_TQ As Double = 0.0
            Dim jestha_TA As Double = 0.0
            Dim asar_TQ As Double = 0.0
            Dim asar_TA As Double = 0.0
            Dim TotalMQty As Double = 0.0
            Dim TotalAmt As Double = 0.0
            Dim TotalSaleQty As Double = 0.0
            Dim TotalAQty As Double = 0.0
            Dim TotalSaleAmt As Double = 0.0
            Dim TotalSQ As Double = 0.0
            ' Slot 14 picks the summed amount field: "Item Basic Amount" uses v45, and any other
            ' value keeps v151.
            Dim ItemColAMount As String = "v151"
            If ReportFilters(14) = "Item Basic Amount" Then
                ItemColAMount = "v45"
            End If
            Dim Filter As String
            ' This filter covers the whole period and only decides which item and unit pairs get a
            ' row; the per-month filters below decide the figures.
            Filter = getDateFilterForQuery(ReportFilters(9), ReportFilters(10))
            Dim SSQL As String = ""
            Dim SSQL1 As String = ""
            Dim RS As New ADODB.Recordset
            Dim RS1 As New ADODB.Recordset
            ' Grouping by item and the chosen unit code gives one row per item and unit pair. The
            ' outer select only orders those rows by Iname.
            SSQL = "select * from (select MasterCode1"
            ' Slot 11 is pasted in as a column name of master1, so the item label can be any
            ' master1 column.
            SSQL = SSQL & " ,(select " & ReportFilters(11) & " from master1 where code=tran2.MasterCode1) as Iname"
            ' MUCode and Munit exist only when slot 12 is Main, Alternate or Sub. The month query
            ' and the unit cell both read them.
            If ReportFilters(12) = "Main" Then
                SSQL = SSQL & ",v4 as MUCode,(select Name from master1 where code=tran2.v4) as Munit "
            End If
            If ReportFilters(12) = "Alternate" Then
                SSQL = SSQL & ",v7 as MUCode,(select Name from master1 where code=tran2.v7) as Munit "
            End If
            If ReportFilters(12) = "Sub" Then
                SSQL = SSQL & ",v10 as MUCode,(select Name from master1 where code=tran2.v10) as Munit "
            End If

            SSQL = SSQL & " from  tran2 where " & Filter & " "

            SSQL = SSQL & " and vchtype in (9,3) and trantype = 1 "

            ' The item filter sits only in this outer query. Each month query below pins the row's
            ' exact mastercode1 instead.
            If ReportFilters(0) = "ONE" Then
                ' MasterName2Code resolves the names in slots 2, 8 and 5 to codes with master
                ' types 6, 11 and 2. Those are the same types the GROUP branches test in master1.
                SSQL = SSQL & " and mastercode1 =" & MasterData.MasterName2Code(ReportFilters(2), 6, 0) & " "
            ElseIf ReportFilters(0) = "GROUP" Then
                ' The trailing -1 completes the IN list and keeps it non-empty when the group
                ' helper returns no codes.
                SSQL = SSQL & " and mastercode1 in (select code from master1 where mastertype=6 and parentgrp in (" & XchangeMasterGroup(ReportFilters(1)) & "-1)) "
            ElseIf ReportFilters(0) = "ALL" Then
                SSQL = SSQL + ""
            ElseIf ReportFilters(0) = "SELECTED" Then
                SSQL = SSQL & " and mastercode1 in (" & AppGlobals.TempSelectedItem & ") "
            ElseIf ReportFilters(0) = "CATEGORY" Then
                SSQL = SSQL & " and mastercode1 in (select mastercode from mastercategory where  catecode = " & MasterData.MasterName2Code(ReportFilters(2), 121, 0) & ")"
            End If

            If ReportFilters(6) = "ONE" Then
                SSQL = SSQL & " and mastercode2 =" & MasterData.MasterName2Code(ReportFilters(8), 11, 0) & " "
            ElseIf ReportFilters(6) = "GROUP" Then
                SSQL = SSQL & "  and mastercode2 in (select code from master1 where mastertype=11 and parentgrp in (" & XchangeMCGroup(ReportFilters(7)) & "-1)) "
            ElseIf ReportFilters(6) = "ALL" Then
                SSQL = SSQL + ""
            ElseIf ReportFilters(6) = "SELECTED" Then
                SSQL = SSQL & "  and mastercode2 in (" & AppGlobals.TempSelectedMC & ") "
            End If
            ' Accounts are matched on the line's own V80 field, both here and in the month query.
            If ReportFilters(3) = "ONE" Then
                SSQL = SSQL & " and V80 =" & MasterData.MasterName2Code(ReportFilters(5), 2, 0) & " "
            ElseIf ReportFilters(3) = "GROUP" Then
                SSQL = SSQL & " and   V80 in (select code from master1 where mastertype=2 and parentgrp in (" & XchangeGroup(ReportFilters(4), False) & " -1 )) "
            ElseIf ReportFilters(3) = "SELECTED" Then
                SSQL = SSQL & " and    V80 in (" & AppGlobals.TempSelectedAccount & ") "
            ElseIf ReportFilters(3) = "CATEGORY" Then
                SSQL = SSQL & " and    V80 in (select mastercode from mastercategory where catecode=" & MasterData.MasterName2Code(ReportFilters(5), 101, 0) & ") "
            End If

            ' The group-by must list the same unit field as the select above, or MUCode would not
            ' be a grouped column.
            SSQL = SSQL & " group by mastercode1"
            If ReportFilters(12) = "Main" Then
                SSQL = SSQL & ",v4"
            End If
            If ReportFilters(12) = "Alternate" Then
                SSQL = SSQL & ",v7"
            End If
            If ReportFilters(12) = "Sub" Then
                SSQL = SSQL & ",v10 "
            End If
            SSQL = SSQL & " ) as v order by Iname"
            RS = QueryExecutor.RunSqlQueryReturn(SSQL, 1)
            ' Counting starts at 1, so the bar reaches 100 on the last row. With 4 rows it shows
            ' 25, 50, 75 and 100.
            icnt = 1
            PrgressBar.Visible = True
            If RS.RecordCount > 0 Then
                While (RS.EOF <> True)
                    ' Nothing in this method sets reportAbort back to False, and both exits set it
                    ' to True. It must therefore be False when a load starts, or the loop leaves
                    ' at the first row.
                    If AppGlobals.reportAbort = True Then
                        MastList.EndUpdate()
                        PrgressBar.Visible = False
                        Exit Sub
                    End If
                    PrgressBar.Value = (icnt / RS.RecordCount) * 100
                    icnt = icnt + 1

                    ' Reset per item row, so a month with no lines for this item shows 0 instead
                    ' of the previous item's figure.
                    Shrawan_TQ = 0.0
                    Shrawan_TA = 0.0
                    Bhadra_TQ = 0.0
                    Bhadra_TA = 0.0
                    Aswin_TQ = 0.0
                    Aswin_TA = 0.0
                    Kartik_TQ = 0.0
                    Kartik_TA = 0.0
                    mansir_TQ = 0.0
                    mansir_TA = 0.0
                    paush_TQ = 0.0
                    paush_TA = 0.0
                    magh_TQ = 0.0
                    magh_TA = 0.0
                    falgun_TQ = 0.0
                    falgun_TA = 0.0
                    chaitra_TQ = 0.0
                    chaitra_TA = 0.0
                    baishakh_TQ = 0.0
                    baishakh_TA = 0.0
                    jestha_TQ = 0.0
                    jestha_TA = 0.0
                    asar_TQ = 0.0
                    asar_TA = 0.0
                    TotalMQty = 0.0
                    TotalAmt = 0.0
                    TotalSaleQty = 0.0
                    TotalAQty = 0.0
                    TotalSaleAmt = 0.0
                    TotalSQ = 0.0

                    ' Walks FinalAccDate by position and skips the gaps left by "-1" entries, so
                    ' each listed month runs one query.
                    For innX As Integer = 0 To UBound(FinalAccDate)

                        If FinalAccDate(innX) <> Nothing Then
                            ' The month name itself is passed as both ends of the range, so the
                            ' helper yields that month's date condition.
                            SSQL1 = getDateFilterForQuery(FinalAccDate(innX), FinalAccDate(innX))
                            ' Grouping by item and voucher type on a single mastercode1 gives at
                            ' most two rows, one for type 9 and one for type 3. That is why the
                            ' values below are assigned rather than added.
                            SSQL = "Select mastercode1,vchtype"
                            SSQL = SSQL & " ,sum(v145) as MQty"
                            SSQL = SSQL & " ,sum(v146) as AQty"
                            SSQL = SSQL & " ,sum(v147) as SQty"
                            SSQL = SSQL & " ,sum(" & ItemColAMount & ") as Amt"
                            ' Pinning the item and, below, the unit code from the outer row keeps
                            ' each month's sums to exactly this row's pair.
                            SSQL = SSQL & " From tran2 Where mastercode1 = " & RS.Fields("mastercode1").Value & ""
                            SSQL = SSQL + " And " & SSQL1 & ""
                            If ReportFilters(12) = "Main" Then
                                SSQL = SSQL + " and v4 = " & RS.Fields("MUCode").Value & ""
                            End If
                            If ReportFilters(12) = "Alternate" Then
                                SSQL = SSQL + " and v7 = " & RS.Fields("MUCode").Value & ""
                            End If
                            If ReportFilters(12) = "Sub" Then
                                SSQL = SSQL + " and v10 = " & RS.Fields("MUCode").Value & ""
                            End If
                            ' The MC and account filters repeat the outer query's, so the monthly
                            ' figures count the same lines that qualified the row.
                            If ReportFilters(6) = "ONE" Then
                                SSQL = SSQL & " and mastercode2 =" & MasterData.MasterName2Code(ReportFilters(8), 11, 0) & " "
                            ElseIf ReportFilters(6) = "GROUP" Then
                                SSQL = SSQL & "  and mastercode2 in (select code from master1 where mastertype=11 and parentgrp in (" & XchangeMCGroup(ReportFilters(7)) & "-1)) "
                            ElseIf ReportFilters(6) = "ALL" Then
                                SSQL = SSQL + ""
                            ElseIf ReportFilters(6) = "SELECTED" Then
                                SSQL = SSQL & "  and mastercode2 in (" & AppGlobals.TempSelectedMC & ") "
                            End If
                            If ReportFilters(3) = "ONE" Then
                                SSQL = SSQL & " and V80 =" & MasterData.MasterName2Code(ReportFilters(5), 2, 0) & " "
                            ElseIf ReportFilters(3) = "GROUP" Then
                                SSQL = SSQL & " and   V80 in (select code from master1 where mastertype=2 and parentgrp in (" & XchangeGroup(ReportFilters(4), False) & " -1 )) "
                            ElseIf ReportFilters(3) = "SELECTED" Then
                                SSQL = SSQL & " and    V80 in (" & AppGlobals.TempSelectedAccount & ") "
                            ElseIf ReportFilters(3) = "CATEGORY" Then
                                SSQL = SSQL & " and    V80 in (select mastercode from mastercategory where catecode=" & MasterData.MasterName2Code(ReportFilters(5), 101, 0) & ") "
                            End If
                            ' The voucher types and trantype also match the outer query. A pair
                            ' shown there can still have zero in any single month.
                            SSQL = SSQL & " And vchtype in (9,3) and trantype = 1"
                            SSQL = SSQL + " group by  mastercode1, vchtype"

                            RS1 = QueryExecutor.RunSqlQueryReturn(SSQL, 1)
                            ' Cleared for each month, so a month with only one voucher type does
                            ' not carry the other type's figure from the previous month.
                            TotalSaleQty = 0.0
                            TotalAQty = 0.0
                            TotalSaleAmt = 0.0
                            TotalSQ = 0.0
                            If RS1.RecordCount > 0 Then
                                While (RS1.EOF <> True)
                                    ' Type 9 fills the sale quantity and amount, and the other
                                    ' type fills TotalAQty and TotalSQ. The quantity field follows
                                    ' slot 12: MQty for Main, AQty for Alternate, SQty for Sub.
                                    ' The amount is the same field either way.
                                    If RS1.Fields("vchtype").Value = 9 Then
                                        If ReportFilters(12) = "Main" And IsDBNull(RS1.Fields("MQty").Value) = False Then
                                            TotalSaleQty = RS1.Fields("MQty").Value
                                        End If
                                        If ReportFilters(12) = "Alternate" And IsDBNull(RS1.Fields("AQty").Value) = False Then
                                            TotalSaleQty = RS1.Fields("AQty").Value
                                        End If
                                        If ReportFilters(12) = "Sub" And IsDBNull(RS1.Fields("SQty").Value) = False Then
                                            TotalSaleQty = RS1.Fields("SQty").Value
                                        End If
                                        If IsDBNull(RS1.Fields("Amt").Value) = False Then
                                            TotalSaleAmt = RS1.Fields("Amt").Value
                                        End If
                                    Else
                                        If ReportFilters(12) = "Main" And IsDBNull(RS1.Fields("MQty").Value) = False Then
                                            TotalAQty = RS1.Fields("MQty").Value
                                        End If
                                        If ReportFilters(12) = "Alternate" And IsDBNull(RS1.Fields("AQty").Value) = False Then
                                            TotalAQty = RS1.Fields("AQty").Value
                                        End If
                                        If ReportFilters(12) = "Sub" And IsDBNull(RS1.Fields("SQty").Value) = False Then
                                            TotalAQty = RS1.Fields("SQty").Value
                                        End If
                                        If IsDBNull(RS1.Fields("Amt").Value) = False Then
                                            TotalSQ = RS1.Fields("Amt").Value
                                        End If
                                    End If

                                    RS1.MoveNext()
                                End While
                            End If

                            ' Quantities add across the two types and amounts subtract. Example:
                            ' type 9 sums to qty -5 and amount 500, and type 3 to qty 2 and amount
                            ' 200. The month then holds qty -3 and amount 300, and its Qty cell
                            ' later shows 3.00.
                            If FinalAccDate(innX) = "Shrawan" Then
                                Shrawan_TQ = TotalSaleQty + TotalAQty
                                Shrawan_TA = TotalSaleAmt - TotalSQ
                            End If
                            If FinalAccDate(innX) = "Bhadra" Then
                                Bhadra_TQ = TotalSaleQty + TotalAQty
                                Bhadra_TA = TotalSaleAmt - TotalSQ
                            End If
                            If FinalAccDate(innX) = "Aswin" Then
                                Aswin_TQ = TotalSaleQty + TotalAQty
                                Aswin_TA = TotalSaleAmt - TotalSQ
                            End If
                            If FinalAccDate(innX) = "Kartik" Then
                                Kartik_TQ = TotalSaleQty + TotalAQty
                                Kartik_TA = TotalSaleAmt - TotalSQ
                            End If
                            If FinalAccDate(innX) = "Mansir" Then
                                mansir_TQ = TotalSaleQty + TotalAQty
                                mansir_TA = TotalSaleAmt - TotalSQ
                            End If
                            If FinalAccDate(innX) = "Paush" Then
                                paush_TQ = TotalSaleQty + TotalAQty
                                paush_TA = TotalSaleAmt - TotalSQ
                            End If
                            If FinalAccDate(innX) = "Magh" Then
                                magh_TQ = TotalSaleQty + TotalAQty
                                magh_TA = TotalSaleAmt - TotalSQ
                            End If
                            If FinalAccDate(innX) = "Falgun" Then
                                falgun_TQ = TotalSaleQty + TotalAQty
                                falgun_TA = TotalSaleAmt - TotalSQ
                            End If
                            If FinalAccDate(innX) = "Chaitra" Then
                                chaitra_TQ = TotalSaleQty + TotalAQty
                                chaitra_TA = TotalSaleAmt - TotalSQ
                            End If
                            If FinalAccDate(innX) = "Baishakh" Then
                                baishakh_TQ = TotalSaleQty + TotalAQty
                                baishakh_TA = TotalSaleAmt - TotalSQ
                            End If
                            If FinalAccDate(innX) = "Jestha" Then
                                jestha_TQ = TotalSaleQty + TotalAQty
                                jestha_TA = TotalSaleAmt - TotalSQ
                            End If
                            If FinalAccDate(innX) = "Asar" Then
                                asar_TQ = TotalSaleQty + TotalAQty
                                asar_TA = TotalSaleAmt - TotalSQ
                            End If
                        End If

                    Next
                    ' Both totals are summed here, before the cell loop flips the sign of each
                    ' month quantity. The flips below therefore do not change TotalMQty, which
                    ' gets its own flip.
                    TotalMQty = Shrawan_TQ + Bhadra_TQ + Aswin_TQ + Kartik_TQ + mansir_TQ + paush_TQ + magh_TQ + falgun_TQ + chaitra_TQ + baishakh_TQ + jestha_TQ + asar_TQ
                    TotalAmt = Shrawan_TA + Bhadra_TA + Aswin_TA + Kartik_TA + mansir_TA + paush_TA + magh_TA + falgun_TA + chaitra_TA + baishakh_TA + jestha_TA + asar_TA

                    ' Blanks the cells the previous row filled. Index 100 is never written, so it
                    ' needs no clearing.
                    For col As Integer = 0 To 99
                        AllColString(col) = ""
                    Next

                    If IsDBNull(RS.Fields("Iname").Value) = False Then
                        AllColString(0) = RS.Fields("Iname").Value
                    End If

                    ' This is the unit name chosen by slot 12 and sits in cell 1, matching the
                    ' unit column added after Item Name.
                    If IsDBNull(RS.Fields("Munit").Value) = False Then
                        AllColString(1) = RS.Fields("Munit").Value
                    End If

                    ' Each value is written at the index where its heading sits and is added to
                    ' the footer at that same index. Cells and footer totals therefore stay
                    ' aligned however many months the range holds.
                    For i As Integer = 0 To MastList.Columns.Count - 1
                        If MastList.Columns(i).Text = "Total Qty" Then
                            ' Quantities are shown and totalled with their sign flipped, while
                            ' amounts keep the sign computed above. The same rule applies to every
                            ' month pair below.
                            TotalMQty = TotalMQty * -1
                            AllColString(i) = FormatAmount(TotalMQty, 2)
                            ' An empty footer cell is seeded with 0, stored as "0", because CDbl
                            ' of an empty string throws. Example: a footer of "4.00" plus a total
                            ' of 3 gives "7.00".
                            If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                                Throw_Total_Footer(i) = 0
                            End If

                            Throw_Total_Footer(i) = FormatAmount(CDbl(Throw_Total_Footer(i)) + CType(TotalMQty, Double), 2)
                        End If
                        If MastList.Columns(i).Text = "Total Amt" Then
                            AllColString(i) = FormatAmount(TotalAmt, 2)
                            If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                                Throw_Total_Footer(i) = 0
                            End If

                            Throw_Total_Footer(i) = FormatAmount(CDbl(Throw_Total_Footer(i)) + CType(TotalAmt, Double), 2)
                        End If
                        ' One pair of tests per month name follows. Each matches only the heading
                        ' built from that month, so months outside the range never reach a cell.
                        If MastList.Columns(i).Text = "Shrawan Qty." Then
                            Shrawan_TQ = Shrawan_TQ * -1
                            AllColString(i) = FormatAmount(Shrawan_TQ, 2)
                            If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                                Throw_Total_Footer(i) = 0
                            End If

                            Throw_Total_Footer(i) = FormatAmount(CDbl(Throw_Total_Footer(i)) + CType(Shrawan_TQ, Double), 2)
                        End If
                        If MastList.Columns(i).Text = "Shrawan Amt." Then
                            AllColString(i) = FormatAmount(Shrawan_TA, 2)
                            If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                                Throw_Total_Footer(i) = 0
                            End If

                            Throw_Total_Footer(i) = FormatAmount(CDbl(Throw_Total_Footer(i)) + CType(Shrawan_TA, Double), 2)
                        End If

                        If MastList.Columns(i).Text = "Bhadra Qty." Then
                            Bhadra_TQ = Bhadra_TQ * -1
                            AllColString(i) = FormatAmount(Bhadra_TQ, 2)
                            If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                                Throw_Total_Footer(i) = 0
                            End If

                            Throw_Total_Footer(i) = FormatAmount(CDbl(Throw_Total_Footer(i)) + CType(Bhadra_TQ, Double), 2)
                        End If
                        If MastList.Columns(i).Text = "Bhadra Amt." Then
                            AllColString(i) = FormatAmount(Bhadra_TA, 2)
                            If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                                Throw_Total_Footer(i) = 0
                            End If

                            Throw_Total_Footer(i) = FormatAmount(CDbl(Throw_Total_Footer(i)) + CType(Bhadra_TA, Double), 2)
                        End If

                        If MastList.Columns(i).Text = "Aswin Qty." Then
                            Aswin_TQ = Aswin_TQ * -1
                            AllColString(i) = FormatAmount(Aswin_TQ, 2)
                            If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                                Throw_Total_Footer(i) = 0
                            End If

                            Throw_Total_Footer(i) = FormatAmount(CDbl(Throw_Total_Footer(i)) + CType(Aswin_TQ, Double), 2)
                        End If
                        If MastList.Columns(i).Text = "Aswin Amt." Then
                            AllColString(i) = FormatAmount(Aswin_TA, 2)
                            If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                                Throw_Total_Footer(i) = 0
                            End If

                            Throw_Total_Footer(i) = FormatAmount(CDbl(Throw_Total_Footer(i)) + CType(Aswin_TA, Double), 2)
                        End If

                        If MastList.Columns(i).Text = "Kartik Qty." Then
                            Kartik_TQ = Kartik_TQ * -1
                            AllColString(i) = FormatAmount(Kartik_TQ, 2)
                            If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                                Throw_Total_Footer(i) = 0
                            End If

                            Throw_Total_Footer(i) = FormatAmount(CDbl(Throw_Total_Footer(i)) + CType(Kartik_TQ, Double), 2)
                        End If
                        If MastList.Columns(i).Text = "Kartik Amt." Then
                            AllColString(i) = FormatAmount(Kartik_TA, 2)
                            If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                                Throw_Total_Footer(i) = 0
                            End If

                            Throw_Total_Footer(i) = FormatAmount(CDbl(Throw_Total_Footer(i)) + CType(Kartik_TA, Double), 2)
                        End If

                        If MastList.Columns(i).Text = "Mansir Qty." Then
                            mansir_TQ = mansir_TQ * -1
                            AllColString(i) = FormatAmount(mansir_TQ, 2)
                            If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                                Throw_Total_Footer(i) = 0
                            End If

                            Throw_Total_Footer(i) = FormatAmount(CDbl(Throw_Total_Footer(i)) + CType(mansir_TQ, Double), 2)
                        End If
                        If MastList.Columns(i).Text = "Mansir Amt." Then

                            AllColString(i) = FormatAmount(mansir_TA, 2)
                            If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                                Throw_Total_Footer(i) = 0
                            End If

                            Throw_Total_Footer(i) = FormatAmount(CDbl(Throw_Total_Footer(i)) + CType(mansir_TA, Double), 2)
                        End If

                        If MastList.Columns(i).Text = "Paush Qty." Then
                            paush_TQ = paush_TQ * -1
                            AllColString(i) = FormatAmount(paush_TQ, 2)
                            If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                                Throw_Total_Footer(i) = 0
                            End If

                            Throw_Total_Footer(i) = FormatAmount(CDbl(Throw_Total_Footer(i)) + CType(paush_TQ, Double), 2)
                        End If
                        If MastList.Columns(i).Text = "Paush Amt." Then

                            AllColString(i) = FormatAmount(paush_TA, 2)
                            If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                                Throw_Total_Footer(i) = 0
                            End If

                            Throw_Total_Footer(i) = FormatAmount(CDbl(Throw_Total_Footer(i)) + CType(paush_TA, Double), 2)
                        End If

                        If MastList.Columns(i).Text = "Magh Qty." Then
                            magh_TQ = magh_TQ * -1
                            AllColString(i) = FormatAmount(magh_TQ, 2)
                            If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                                Throw_Total_Footer(i) = 0
                            End If

                            Throw_Total_Footer(i) = FormatAmount(CDbl(Throw_Total_Footer(i)) + CType(magh_TQ, Double), 2)
                        End If
                        If MastList.Columns(i).Text = "Magh Amt." Then

                            AllColString(i) = FormatAmount(magh_TA, 2)
                            If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                                Throw_Total_Footer(i) = 0
                            End If

                            Throw_Total_Footer(i) = FormatAmount(CDbl(Throw_Total_Footer(i)) + CType(magh_TA, Double), 2)
                        End If


                        If MastList.Columns(i).Text = "Falgun Qty." Then
                            falgun_TQ = falgun_TQ * -1
                            AllColString(i) = FormatAmount(falgun_TQ, 2)
                            If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                                Throw_Total_Footer(i) = 0
                            End If

                            Throw_Total_Footer(i) = FormatAmount(CDbl(Throw_Total_Footer(i)) + CType(falgun_TQ, Double), 2)
                        End If
                        If MastList.Columns(i).Text = "Falgun Amt." Then

                            AllColString(i) = FormatAmount(falgun_TA, 2)
                            If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                                Throw_Total_Footer(i) = 0
                            End If

                            Throw_Total_Footer(i) = FormatAmount(CDbl(Throw_Total_Footer(i)) + CType(falgun_TA, Double), 2)
                        End If

                        If MastList.Columns(i).Text = "Chaitra Qty." Then
                            chaitra_TQ = chaitra_TQ * -1
                            AllColString(i) = FormatAmount(chaitra_TQ, 2)
                            If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                                Throw_Total_Footer(i) = 0
                            End If

                            Throw_Total_Footer(i) = FormatAmount(CDbl(Throw_Total_Footer(i)) + CType(chaitra_TQ, Double), 2)
                        End If
                        If MastList.Columns(i).Text = "Chaitra Amt." Then

                            AllColString(i) = FormatAmount(chaitra_TA, 2)
                            If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                                Throw_Total_Footer(i) = 0
                            End If

                            Throw_Total_Footer(i) = FormatAmount(CDbl(Throw_Total_Footer(i)) + CType(chaitra_TA, Double), 2)
                        End If

                        If MastList.Columns(i).Text = "Baishakh Qty." Then
                            baishakh_TQ = baishakh_TQ * -1
                            AllColString(i) = FormatAmount(baishakh_TQ, 2)
                            If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                                Throw_Total_Footer(i) = 0
                            End If

                            Throw_Total_Footer(i) = FormatAmount(CDbl(Throw_Total_Footer(i)) + CType(baishakh_TQ, Double), 2)
                        End If
                        If MastList.Columns(i).Text = "Baishakh Amt." Then

                            AllColString(i) = FormatAmount(baishakh_TA, 2)
                            If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                                Throw_Total_Footer(i) = 0
                            End If

                            Throw_Total_Footer(i) = FormatAmount(CDbl(Throw_Total_Footer(i)) + CType(baishakh_TA, Double), 2)
                        End If

                        If MastList.Columns(i).Text = "Jestha Qty." Then
                            jestha_TQ = jestha_TQ * -1
                            AllColString(i) = FormatAmount(jestha_TQ, 2)
                            If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                                Throw_Total_Footer(i) = 0
                            End If

                            Throw_Total_Footer(i) = FormatAmount(CDbl(Throw_Total_Footer(i)) + CType(jestha_TQ, Double), 2)
                        End If
                        If MastList.Columns(i).Text = "Jestha Amt." Then

                            AllColString(i) = FormatAmount(jestha_TA, 2)
                            If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                                Throw_Total_Footer(i) = 0
                            End If

                            Throw_Total_Footer(i) = FormatAmount(CDbl(Throw_Total_Footer(i)) + CType(jestha_TA, Double), 2)
                        End If

                        If MastList.Columns(i).Text = "Asar Qty." Then
                            asar_TQ = asar_TQ * -1
                            AllColString(i) = FormatAmount(asar_TQ, 2)
                            If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                                Throw_Total_Footer(i) = 0
                            End If

                            Throw_Total_Footer(i) = FormatAmount(CDbl(Throw_Total_Footer(i)) + CType(asar_TQ, Double), 2)
                        End If
                        If MastList.Columns(i).Text = "Asar Amt." Then

                            AllColString(i) = FormatAmount(asar_TA, 2)
                            If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                                Throw_Total_Footer(i) = 0
                            End If

                            Throw_Total_Footer(i) = FormatAmount(CDbl(Throw_Total_Footer(i)) + CType(asar_TA, Double), 2)
                        End If
                    Next
                    ' Receives the filled cell array before the ListViewItem is built from it, so
                    ' anything it writes into the array is shown in the row.
                    GenerateTotalRow(MastList, AllColString, 0, 1, 1, 1, 0)
                    Dim k As New ListViewItem(AllColString)
                    ' After the report name, the parts follow the slots
                    ' loadSalesItemWiseStandardMonthly1 reads. Slots 0-13 keep their places, N
                    ' takes its Price slot 14, this method's slot 14 takes slot 15, and the row's
                    ' item code takes slot 16.
                    k.Tag = "SalesItemWiseStandardMonthly1;" & ReportFilters(0) & ";" & ReportFilters(1) & ";" & ReportFilters(2) & ";" & ReportFilters(3) & ";" & ReportFilters(4) & ";" & ReportFilters(5) & ";" & ReportFilters(6) & ";" & ReportFilters(7) & ";" & ReportFilters(8) & ";" & ReportFilters(9) & ";" & ReportFilters(10) & ";" & ReportFilters(11) & ";" & ReportFilters(12) & ";" & ReportFilters(13) & ";" & "N" & ";" & ReportFilters(14) & ";" & RS.Fields("Mastercode1").Value & ";"

                    MastList.Items.Add(k)

                    RS.MoveNext()
                End While
            End If


        End With

        ' Runs even when the outer query returned no rows, so the headed, empty list is still
        ' repainted.
        MastList.EndUpdate()

        ' Both flags are set at the end, as in the early exit, so a later call with Refresh ticked
        ' sees the same state.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub

End Class
