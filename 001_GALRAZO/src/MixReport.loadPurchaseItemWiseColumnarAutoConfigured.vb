' Builds an item-wise purchase analysis in a ListView: one row per item, then one quantity column
' per supplier that has purchase vouchers, each optionally followed by an amount column. When the
' supplier filter is ALL, the method gets the supplier columns from a query. It then runs one
' grouped query of item-by-supplier totals ordered by item and walks it, collecting each item's
' supplier cells in a shared string array until the item code changes. A second query per result
' row fills the item's total quantity and amount. Other supplier filter modes go to sibling
' methods with the same parameters.
Imports ADODB
Partial Public Class MixReport

    ''' <summary>
    ''' ReportFilters is read by position: 0 item mode, 1 item group, 2 item name or category, 3
    ''' supplier mode, 4 supplier group or category, 5 supplier name, 6 MC flag, 7 MC name, 8 and 9
    ''' date range, 11 quantity kind, 12 amount columns flag, 13 opening items flag, 14 voucher type
    ''' choice.
    ''' </summary>
    Public Sub loadPurchaseItemWiseColumnarAutoConfigured(ByRef LableHading As System.Windows.Forms.Label, ByRef PrgressBar As System.Windows.Forms.ProgressBar, ByRef MastList As System.Windows.Forms.ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Windows.Forms.Label, ByRef Lbl_Header3 As Windows.Forms.Label, ByRef Lbl_Header4 As Windows.Forms.Label, ByRef Lbl_Header5 As Windows.Forms.Label, ByRef Lbl_Footer1 As Windows.Forms.Label, ByRef Lbl_Footer2 As Windows.Forms.Label, ByRef Lbl_Footer3 As Windows.Forms.Label, ByRef Lbl_Footer4 As Windows.Forms.Label, ByRef SelectedMaster() As String, ByRef RefreshReport As Windows.Forms.CheckBox, ByRef ReportReload As Boolean)
        Dim Abs As Long
        Dim ReportFunctions As MixReport = Me
        Dim DbaseCompanies As GALRAZO.ExecuteQuery = AppGlobals.QueryExecutor
        ' When the refresh box is checked and a report has already loaded, nothing is rebuilt: the
        ' abort flags are raised and the bar is hidden, and control then passes through
        ' FinishReport, which repeats those same steps.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            System.Windows.Forms.Application.DoEvents()
        Else
            ' ReportReload is ByRef, so the caller's flag stays True after a build, and the next
            ' call with the refresh box checked takes the abort branch above.
            ReportReload = True
            Dim rowindex As Integer
            Dim colindex As Integer

            LableHading.Text = "Item Wise Purchase Analysis"
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()
            ' FillHeaders writes generic header and footer text first; in the ALL branch,
            ' Lbl_Header2, Lbl_Header4 and Lbl_Header5 are overwritten below with filter-specific
            ' text.
            FillHeaders(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            If ReportFilters.Item(3) = "ALL" Then
                ' Supplier columns come from type 2 masters that appear as v150 on tran2 rows with
                ' trantype 1 and vchtype 2; this list does not depend on the date, item or
                ' voucher-type filters applied later.
                Dim strsql3 As String = "select code,name from master1 as m where m.code in(select v150 from tran2 as t where t.trantype=1 and t.vchtype=2) and mastertype=2"
                Dim rs3 As New ADODB.Recordset
                rs3 = DbaseCompanies.RunSqlQueryReturn(strsql3, 1)
                rowindex = 0
                colindex = 0
                Dim colcount As Integer
                ' With amounts on, each supplier takes two columns, its name and "Amount", so the
                ' column count doubles.
                If ReportFilters.Item(12) = "Y" Then
                    colcount = rs3.RecordCount * 2
                Else
                    colcount = rs3.RecordCount
                End If
                ' A VB array bound is its upper index, so Col_header has colcount+1 slots and the
                ' last one stays empty; with 3 suppliers and amounts, colcount is 6, slots 0 to 5
                ' hold name/Amount pairs and slot 6 is unused.
                Dim Col_header(colcount) As String
                Dim SubCol_header(rs3.RecordCount) As String
                Dim iCol As Integer
                If rs3.RecordCount > 0 Then
                    For iCol = 0 To rs3.RecordCount - 1
                        If ReportFilters.Item(12) = "Y" Then
                            Col_header(rowindex) = rs3.Fields("name").Value
                            Col_header(rowindex + 1) = "Amount"
                            rowindex = rowindex + 2
                        Else
                            Col_header(rowindex) = rs3.Fields("name").Value
                            rowindex = rowindex + 1
                        End If
                        rs3.MoveNext()
                    Next
                End If
                'FOR GENERATE SELECTED CLOUMN IN LIST VIEW
                Dim icol1 As Integer
                MastList.Columns.Add("Item", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("Unit", 100, HorizontalAlignment.Left)
                ' Stopping at Length-2 skips the spare slot; with 3 suppliers and amounts the list
                ' becomes Item, Unit, six supplier columns, Total Qty and Total Amount, ten
                ' columns in all.
                For icol1 = 0 To Col_header.Length - 2
                    MastList.Columns.Add(Col_header(icol1), 100, HorizontalAlignment.Right)
                Next
                MastList.Columns.Add("Total Qty.", 100, HorizontalAlignment.Right)
                If ReportFilters.Item(12) = "Y" Then
                    MastList.Columns.Add("Total Amount", 100, HorizontalAlignment.Right)
                End If
                MastList.View = View.Details
                MastList.GridLines = True
                MastList.FullRowSelect = True
                ' An item mode other than these five leaves whatever FillHeaders put in
                ' Lbl_Header2.
                If ReportFilters.Item(0) = "ALL" Then
                    Lbl_Header2.Text = "All Items "
                ElseIf ReportFilters.Item(0) = "GROUP" Then
                    Lbl_Header2.Text = "Item Group : " & ReportFilters.Item(1)
                ElseIf ReportFilters.Item(0) = "ONE" Then
                    Lbl_Header2.Text = "Item Name : " & ReportFilters.Item(2)
                ElseIf ReportFilters.Item(0) = "SELECTED" Then
                    Lbl_Header2.Text = "Selected Items"
                ElseIf ReportFilters.Item(0) = "CATEGORY" Then
                    Lbl_Header2.Text = "Item Category : " & ReportFilters.Item(2)
                End If
                If ReportFilters.Item(6) = "Y" Then
                    Lbl_Header4.Text = "MC : " & ReportFilters.Item(7)
                Else
                    Lbl_Header4.Text = "All MCs"
                End If
                ' The range is shown in the alternate calendar when the company uses it, otherwise
                ' as dd-MM-yyyy.
                If AppGlobals.Comp_CompanyDateType = AlternateDateType Then
                    Lbl_Header5.Text = "Date From : " & ToAlternateDate(CDate(ReportFilters.Item(8))) & " To : " & ToAlternateDate(CDate(ReportFilters.Item(9)))
                Else
                    Lbl_Header5.Text = "Date From : " & Format(CDate(ReportFilters.Item(8)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters.Item(9)), "dd-MM-yyyy")
                End If
                ' SubAry holds one row's cell text indexed by ListView column; its colcount+12
                ' slots cover the at most colcount+4 columns, including both total cells.
                Dim SubAry(Col_header.Length + 10) As String
                Dim AdjInt As Integer = 0
                ' lvSRow holds the latest snapshot of the item row being built; it is added to the
                ' list only when the next item starts or after the loop ends.
                Dim lvSRow As New ListViewItem
                Dim strSql As String
                'first grid will show the all items and all party wise only purchase type vouchers , we cant take the 
                strSql = "select mastercode1,(select name from master1 as m where m.code=tran2.mastercode1) as Iname,max(mastercode2) as mc, sum(v145) as mqty,"
                ' The query yields one row per item and supplier pair, summing v145, v146 and v147
                ' as the main, alternate and sub quantities and v19 as the amount, with the unit
                ' name looked up through v4.
                strSql = strSql & "(select name from master1 as ms where ms.code in (select v4 from tran2 as t where t.mastercode1=tran2.mastercode1)) as unit,"
                strSql = strSql & "sum(v146) as aqty,sum(v147) as sqty, sum(v19) as amount,v150 from tran2 where trantype=1"
                ' Both date bounds are inclusive.
                strSql = strSql & " and dated>=" & FormatDateTime(ReportFilters.Item(8), Microsoft.VisualBasic.DateFormat.GeneralDate, False) & " and dated<=" & FormatDateTime(ReportFilters.Item(9), Microsoft.VisualBasic.DateFormat.GeneralDate, False) & " "
                ' Narrows the rows by the item mode in ReportFilters(0); ALL adds no condition.
                If ReportFilters.Item(0) = "ALL" Then
                    strSql = strSql & ""
                ElseIf ReportFilters.Item(0) = "GROUP" Then
                    strSql = strSql & " and  Mastercode1 in (select code from master1 where parentgrp in (" & Convert2Ledger_Code(ReportFilters.Item(1)) & "-1))"
                ElseIf ReportFilters.Item(0) = "ONE" Then
                    strSql = strSql & " and Mastercode1 = " & MasterData.MasterName2Code(ReportFilters.Item(2), 6, 0) & ""
                ElseIf ReportFilters.Item(0) = "SELECTED" Then
                    strSql = strSql & " and Mastercode1 in ( " & AppGlobals.TempSelectedItem & ") "
                ElseIf ReportFilters.Item(0) = "CATEGORY" Then
                    strSql = strSql & " and Mastercode1 in (select mastercode from mastercategory where catecode=" & MasterData.MasterName2Code(ReportFilters.Item(2), 121, 0) & ") "
                End If
                If ReportFilters.Item(3) = "ALL" Then
                    strSql = strSql & ""
                ElseIf ReportFilters.Item(3) = "GROUP" Then
                    strSql = strSql & " and  v150 in (select code from master1 where Parentgrp in (" & MultiParent2Ledger_Code(ReportFilters.Item(4), False) & "-1))"
                ElseIf ReportFilters.Item(3) = "ONE" Then
                    strSql = strSql & " and v150 = " & MasterData.MasterName2Code(ReportFilters.Item(5), 2, 0) & ""
                ElseIf ReportFilters.Item(3) = "SELECTED" Then
                    strSql = strSql & " and v150 in ( " & AppGlobals.TempSelectedAccount & ") "
                ElseIf ReportFilters.Item(3) = "CATEGORY" Then
                    strSql = strSql & " and v150 in (select mastercode from mastercategory where catecode=" & MasterData.MasterName2Code(ReportFilters.Item(4), 101, 0) & ") "
                End If
                ' Nett Purchase and Purchase And Purchase Return both take vchtype 2 and 10;
                ' Purchase Only takes 2 and Purchase Return Only takes 10; any other text adds no
                ' voucher condition.
                If ReportFilters.Item(14) = "Nett Purchase" Then
                    strSql = strSql & " and vchtype in(2,10)"
                ElseIf ReportFilters.Item(14) = "Purchase And Purchase Return" Then
                    strSql = strSql & " and vchtype in(2,10)"
                ElseIf ReportFilters.Item(14) = "Purchase Only" Then
                    strSql = strSql & " and vchtype=2"
                ElseIf ReportFilters.Item(14) = "Purchase Return Only" Then
                    strSql = strSql & " and vchtype=10"
                End If
                ' With the MC flag set, only rows whose mastercode2 is the MC named in
                ' ReportFilters(7) count.
                If ReportFilters.Item(6) = "Y" Then
                    strSql = strSql & " and mastercode2 in (" & MasterData.MasterName2Code(ReportFilters.Item(7), 11, 0) & ")"
                End If
                strSql = strSql & "  group by mastercode1,v150"
                ' With the opening items flag, every masteropnitem row for the MC in
                ' ReportFilters(7) is appended with zero quantities and amount and 0 as supplier,
                ' so those items get a row even without purchases. The final order by covers the
                ' whole union.
                If (ReportFilters.Item(13) = "Y") Then
                    strSql = strSql & " union all"
                    strSql = strSql & " select mastercode1,(select name from master1 as m where m.code=masteropnitem.mastercode1) as Iname,mastercode2,0,(select name from master1 as ms where ms.code in (select v8 from master1 as t where t.code=masteropnitem.mastercode1)) as unit,0,0,0,0 from masteropnitem where mastercode2 in (" & MasterData.MasterName2Code(ReportFilters.Item(7), 11, 0) & ") order by mastercode1"
                Else
                    ' Ordering by item code keeps all rows of one item together, which the loop
                    ' below relies on to tell when an item ends.
                    strSql = strSql & " order by mastercode1"
                End If
                ' FooterTemp holds the item code of the row being built; this large value marks
                ' that no row has been read yet.
                Dim FooterTemp As Long = 3333333333333333333
                Dim rsmastBal As New ADODB.Recordset
                rsmastBal = DbaseCompanies.RunSqlQueryReturn(strSql, 1)
                Abs = 1
                If rsmastBal.RecordCount > 0 Then
                    While Not rsmastBal.EOF
                        ' An abort jumps straight to FinishReport, so the row still being built is
                        ' never added.
                        If AppGlobals.reportAbort Then GoTo FinishReport
                        ' Abs counts rows from 1, so with 4 rows the bar reads 25, 50, 75 and 100.
                        PrgressBar.Value = (Abs / rsmastBal.RecordCount) * 100
                        Abs = Abs + 1

                        ' Same item as before: setting -850 avoids adding or clearing the row, and
                        ' because -850 differs from the item code, the fill block below still runs
                        ' and adds this supplier's cell to the ones already gathered.
                        If FooterTemp <> 3333333333333333333 And _
                        FooterTemp = rsmastBal.Fields("mastercode1").Value Then
                            'NO MEANING THIS STATEMENT I USED BECAUSE DONT ENTER IN NEXT CONDITION
                            FooterTemp = -850
                        Else
                            ' A new item after the first: the previous item's snapshot is added,
                            ' then slots 0 to Col_header.Length (item, unit and supplier cells)
                            ' are cleared; the total cells are rewritten for every row anyway.
                            If FooterTemp <> 3333333333333333333 Then
                                MastList.Items.Add(lvSRow)
                                For colindex = 0 To Col_header.Length
                                    SubAry(colindex) = ""
                                Next
                            End If
                        End If
                        ' In each branch this block sets FooterTemp to the current item code
                        ' before filling the name, unit and supplier cells.
                        If FooterTemp = 3333333333333333333 Or _
                        FooterTemp <> rsmastBal.Fields("mastercode1").Value Then
                            If (ReportFilters.Item(13) = "Y") Then
                                If FooterTemp <> rsmastBal.Fields("mastercode1").Value Then
                                    SubAry(0) = rsmastBal.Fields("Iname").Value
                                Else
                                    SubAry(0) = ""
                                End If
                                FooterTemp = rsmastBal.Fields("mastercode1").Value
                            Else
                                FooterTemp = rsmastBal.Fields("mastercode1").Value
                                ' A null item code gives an empty item name.
                                If Not IsDBNull(rsmastBal.Fields("mastercode1").Value) Then
                                    SubAry(0) = rsmastBal.Fields("Iname").Value
                                Else
                                    SubAry(0) = ""
                                End If

                            End If

                            SubAry(1) = rsmastBal.Fields("unit").Value
                            If ReportFilters.Item(12) = "Y" Then
                                ' With amounts, the scan stops at Count-2, so ic+1 never passes
                                ' the last column. A match is by header text against the supplier
                                ' name from v150, so the value goes into every column carrying
                                ' that name.
                                For ic As Integer = 2 To MastList.Columns.Count - 2
                                    If MastList.Columns.Item(ic).Text = MasterData.MasterCode2Name(rsmastBal.Fields("v150").Value) Then
                                        ' ReportFilters(11) picks the quantity: Main uses mqty,
                                        ' Alternate aqty and Sub sqty; any other value leaves the
                                        ' cell as it was.
                                        If ReportFilters.Item(11) = "Main" Then
                                            SubAry(ic) = ReportFunctions.IndianFormat(rsmastBal.Fields("mqty").Value, 2)
                                            SubAry(ic + 1) = ReportFunctions.IndianFormat(rsmastBal.Fields("amount").Value, 2)
                                        ElseIf ReportFilters.Item(11) = "Alternate" Then
                                            SubAry(ic) = ReportFunctions.IndianFormat(rsmastBal.Fields("aqty").Value, 2)
                                            SubAry(ic + 1) = ReportFunctions.IndianFormat(rsmastBal.Fields("amount").Value, 2)
                                        ElseIf ReportFilters.Item(11) = "Sub" Then
                                            SubAry(ic) = ReportFunctions.IndianFormat(rsmastBal.Fields("sqty").Value, 2)
                                            SubAry(ic + 1) = ReportFunctions.IndianFormat(rsmastBal.Fields("amount").Value, 2)
                                        End If
                                    End If
                                Next
                            Else
                                ' Without amount columns, the scan runs to the last column, Total
                                ' Qty, which only matches a supplier of that name.
                                For ic As Integer = 2 To MastList.Columns.Count - 1
                                    If MastList.Columns.Item(ic).Text = MasterData.MasterCode2Name(rsmastBal.Fields("v150").Value) Then
                                        If ReportFilters.Item(11) = "Main" Then
                                            SubAry(ic) = ReportFunctions.IndianFormat(rsmastBal.Fields("mqty").Value, 2)
                                        ElseIf ReportFilters.Item(11) = "Alternate" Then
                                            SubAry(ic) = ReportFunctions.IndianFormat(rsmastBal.Fields("aqty").Value, 2)
                                        ElseIf ReportFilters.Item(11) = "Sub" Then
                                            SubAry(ic) = ReportFunctions.IndianFormat(rsmastBal.Fields("sqty").Value, 2)
                                        End If
                                    End If
                                Next
                            End If
                        End If
                        ' Runs once per result row. The total covers all suppliers and MCs for
                        ' the item within the dates and voucher types, so it need not equal the
                        ' sum of the shown columns.
                        Dim strsql1 As String
                        strsql1 = "select sum(v145) as mqty,sum(v146) as aqty,sum(v147) as sqty, sum(v19) as amount from tran2"
                        strsql1 = strsql1 & " where trantype=1 and mastercode1=" & rsmastBal.Fields("mastercode1").Value & " "
                        strsql1 = strsql1 & " and dated>=" & FormatDateTime(ReportFilters.Item(8), Microsoft.VisualBasic.DateFormat.GeneralDate, False) & " and dated<=" & FormatDateTime(ReportFilters.Item(9), Microsoft.VisualBasic.DateFormat.GeneralDate, False) & " "
                        ' Uses the same voucher-type rules as the main query, so the totals follow
                        ' the chosen voucher type.
                        If ReportFilters.Item(14) = "Nett Purchase" Then
                            strsql1 = strsql1 & " and vchtype in(2,10)"
                        ElseIf ReportFilters.Item(14) = "Purchase And Purchase Return" Then
                            strsql1 = strsql1 & " and vchtype in(2,10)"
                        ElseIf ReportFilters.Item(14) = "Purchase Only" Then
                            strsql1 = strsql1 & " and vchtype=2"
                        ElseIf ReportFilters.Item(14) = "Purchase Return Only" Then
                            strsql1 = strsql1 & " and vchtype=10"
                        End If
                        If (ReportFilters.Item(13) = "Y") Then
                            strSql = strSql & " union all "
                            strSql = strSql & "select 0 as mqty,0,0,0 as amount from masteropnitem where mastercode1=" & rsmastBal.Fields("mastercode1").Value & ""
                        End If
                        Dim rsmastBal_Bal As New ADODB.Recordset
                        rsmastBal_Bal = DbaseCompanies.RunSqlQueryReturn(strsql1, 1)
                        'FOR GRID THIRD SECOND PART 
                        Dim iMastQty As Double
                        Dim iMastAmount As Double
                        ' The sum query returns one row; when no rows match, its sums are null and
                        ' both totals become 0. Alternate and Sub pick aqty and sqty, and any
                        ' other value, Main included, falls back to mqty.
                        While Not rsmastBal_Bal.EOF
                            If Not IsDBNull(rsmastBal_Bal.Fields("mqty").Value) And Not IsDBNull(rsmastBal_Bal.Fields("amount").Value) Then
                                If ReportFilters.Item(11) = "Alternate" Then
                                    iMastQty = rsmastBal_Bal.Fields("aqty").Value
                                ElseIf ReportFilters.Item(11) = "Sub" Then
                                    iMastQty = rsmastBal_Bal.Fields("sqty").Value
                                Else
                                    iMastQty = rsmastBal_Bal.Fields("mqty").Value
                                End If
                                iMastAmount = rsmastBal_Bal.Fields("amount").Value
                            Else
                                iMastQty = 0
                                iMastAmount = 0
                            End If
                            rsmastBal_Bal.MoveNext()
                        End While
                        ' AdjInt is the Total Qty column: with 3 suppliers and amounts there are
                        ' 10 columns, so it is 8 and Total Amount is 9; without amounts there are
                        ' 6 columns and it is 5.
                        If ReportFilters.Item(12) = "Y" Then
                            AdjInt = MastList.Columns.Count - 2
                        Else
                            AdjInt = MastList.Columns.Count - 1
                        End If
                        SubAry(AdjInt) = ReportFunctions.IndianFormat(iMastQty, 2)
                        If ReportFilters.Item(12) = "Y" Then
                            SubAry(AdjInt + 1) = ReportFunctions.IndianFormat(iMastAmount, 2)
                        End If
                        'FOR PLACE FOOTER AND CLEAR SUBARRAY
                        If FooterTemp <> rsmastBal.Fields("mastercode1").Value Then
                            MastList.Items.Add(lvSRow)
                            For colindex = 0 To Col_header.Length
                                SubAry(colindex) = ""
                            Next
                        End If


                        ' The ListViewItem constructor copies the strings into subitems, so
                        ' clearing SubAry later does not change rows already added.
                        lvSRow = New ListViewItem(SubAry)
                        rsmastBal.MoveNext()
                    End While
                    ' Rows are added only when the next item begins, so the last item's row is
                    ' added here after the loop.
                    lvSRow = New ListViewItem(SubAry)
                    MastList.Items.Add(lvSRow)
                    For colindex = 0 To Col_header.Length
                        SubAry(colindex) = ""
                    Next
                End If
            Else
                ' Other supplier modes are built by sibling methods that get the same arguments;
                ' any other value draws nothing beyond the FillHeaders text.
                If ReportFilters.Item(3) = "GROUP" Then
                    loadPurchaseItemWiseColumnar1(LableHading, PrgressBar, MastList, ReportFilters, Throw_Total_Footer, Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, SelectedMaster,
                                                        RefreshReport, ReportReload)
                ElseIf ReportFilters.Item(3) = "ONE" Then
                    loadPurchaseItemWiseColumnarforone(LableHading, PrgressBar, MastList, ReportFilters, Throw_Total_Footer, Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, SelectedMaster,
                                                        RefreshReport, ReportReload)
                ElseIf ReportFilters.Item(3) = "SELECTED" Then
                    loadPurchaseItemWiseColumnarforselected(LableHading, PrgressBar, MastList, ReportFilters, Throw_Total_Footer, Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, SelectedMaster,
                                                            RefreshReport, ReportReload)
                ElseIf ReportFilters.Item(3) = "CATEGORY" Then
                    loadPurchaseItemWiseColumnarforCATEGORY(LableHading, PrgressBar, MastList, ReportFilters, Throw_Total_Footer, Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, SelectedMaster,
                                                            RefreshReport, ReportReload)
                End If
            End If
        End If
' A normal finish, an abort from the loop and the refresh branch all end here, leaving both flags
' True and the bar hidden.
FinishReport:
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        System.Windows.Forms.Application.DoEvents()
    End Sub

End Class
