' Builds a columnar sales grid in a ListView with one row per item and one column per customer or
' customer group, plus optional paired amount columns and closing total columns. Column headers
' come first from a master query. A grouped query over tran2, sorted by item code, is then walked
' record by record, filling a shared string array that becomes the row for the current item. A
' second aggregate query per record supplies the item's total quantity and amount. Cells are
' matched to columns by comparing each header's text with the customer name looked up from the
' record's party code, so header texts and master names must agree.
Imports GALRAZO.ADODB
Imports GALRAZO.GALRAZO_ClsEnums
Partial Public Class MixReport
    ''' <summary>
    ''' ReportFilters is read by position: 0 and 1 are the item group filter and name, 2 and 3 the
    ''' customer scope and group name, 4 and 5 the MC filter and name, 6 the range mode, 7 and 9 the
    ''' voucher range, 8 and 10 the date range, 12 the amount columns, 13 the opening items and 14
    ''' the sale type.
    ''' </summary>
    Sub loadSalesItemGroupWiseColumnarAutoConfigured(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' When Refresh is checked and an earlier run has set ReportReload, the build is skipped
        ' and only the cleanup at Label4 runs, so the grid keeps what it already shows.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            GoTo Label4
        Else
            ' Records that a build has run, so the next call with Refresh checked takes the early
            ' exit above.
            ReportReload = True
        End If
        LableHading.Text = "Item Wise Sales Analysis"
        Dim mastQry As String
        ' Columns are cleared as well as items because they are rebuilt from the current customer
        ' list and would otherwise stack onto the previous run's headers.
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()
        resetLabelCaptions(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        ' ALL takes every customer (mastertype 2) that appears as party code v150 on a sales or
        ' sales-return line. GROUP takes only the named group itself (mastertype 1), which gives a
        ' single column titled with the group's name.
        If ReportFilters(2) = "ALL" Then
            mastQry = "select code,name from master1 as m where m.code in(select v150 from tran2 as t where t.trantype=1 and t.vchtype in(9,3)) and mastertype=2"
        ElseIf ReportFilters(2) = "GROUP" Then
            mastQry = "select code,name from master1 as m where m.code in(" & MasterData.MasterName2Code(ReportFilters(3), 1, 0) & ") and mastertype=1"
        End If
        Dim mastRs As New ADODB.Recordset
        mastRs = QueryExecutor.RunSqlQueryReturn(mastQry, 1)
        Dim itmCnt As Integer
        itmCnt = 0
        Dim totCount As Integer
        totCount = 0
        Dim TotalItemCount As Integer
        ' With amounts on, each customer needs two slots, its name and an "Amount" header, so the
        ' count doubles; for example, 3 customers give 6 slots.
        If ReportFilters(12) = "Y" Then
            TotalItemCount = mastRs.RecordCount * 2
        Else
            TotalItemCount = mastRs.RecordCount
        End If
        ' VB arrays are sized by upper bound, so itmArr has TotalItemCount + 1 elements and its
        ' last element stays empty.
        Dim itmArr(TotalItemCount) As String
        Dim partyArr(mastRs.RecordCount) As String
        If mastRs.RecordCount > 0 Then
            For i As Integer = 0 To mastRs.RecordCount - 1
                If ReportFilters(12) = "Y" Then
                    itmArr(itmCnt) = mastRs.Fields("name").Value
                    itmArr(itmCnt + 1) = "Amount"
                    itmCnt = itmCnt + 2
                Else
                    itmArr(itmCnt) = mastRs.Fields("name").Value
                    itmCnt = itmCnt + 1
                End If
                mastRs.MoveNext()
            Next
        End If

        resetLabelCaptions(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        MastList.Columns.Add("Group", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("Unit", 100, HorizontalAlignment.Left)
        ' The loop stops at Length - 2 to skip that empty slot; with 3 customers and amounts on, 6
        ' columns are added here, for 10 in all with Group, Unit, Total Qty and Total Amount.
        For i As Integer = 0 To itmArr.Length - 2
            MastList.Columns.Add(itmArr(i), 100, HorizontalAlignment.Right)
        Next

        MastList.Columns.Add("Total Qty.", 100, HorizontalAlignment.Right)
        If ReportFilters(12) = "Y" Then
            MastList.Columns.Add("Total Amount", 100, HorizontalAlignment.Right)
        End If
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        If ReportFilters(0) = "ALL" Then
            Lbl_Header2.Text = "All Groups "
        ElseIf ReportFilters(0) = "GROUP" Then
            Lbl_Header2.Text = "Group Name : " & ReportFilters(1)
        End If
        If ReportFilters(4) = "Y" Then
            Lbl_Header4.Text = "MC : " & ReportFilters(5)
        Else
            Lbl_Header4.Text = "All MCs"
        End If
        ' Voucher-wise mode reads the range from slots 7 and 9 and date mode from 8 and 10; the
        ' query filters below use the same pairs.
        If ReportFilters(6) = "Voucher-Wise" Then
            If AppGlobals.Comp_CompanyDateType = NepaliDateType Then
                Lbl_Header5.Text = "Date From : " & showNepaliDates(CDate(ReportFilters(7))) & " To : " & showNepaliDates(CDate(ReportFilters(9)))
            Else
                Lbl_Header5.Text = "Date From : " & Format(CDate(ReportFilters(7)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(9)), "dd-MM-yyyy")
            End If
        Else
            If AppGlobals.Comp_CompanyDateType = NepaliDateType Then
                Lbl_Header5.Text = "Date From : " & showNepaliDates(CDate(ReportFilters(8))) & " To : " & showNepaliDates(CDate(ReportFilters(10)))
            Else
                Lbl_Header5.Text = "Date From : " & Format(CDate(ReportFilters(8)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(10)), "dd-MM-yyyy")
            End If
        End If


        ' Holds the cells of the row being built; it is reused across items and blanked each time
        ' a row is flushed, and the margin of 10 covers the Group, Unit and total columns.
        Dim lstArr(itmArr.Length + 10) As String
        Dim colIncr As Integer
        colIncr = 0
        Dim itm As New ListViewItem
        Dim cmd As String

        ' Returns one row per item and party code, with summed quantity (v145), amount (v19) and
        ' other sums, plus the item's name, parent group code, group name and unit name looked up
        ' from master1.
        cmd = "select mastercode1,(select name from master1 as m where m.code=tran2.mastercode1) as Iname,(select parentgrp from master1 where code=tran2.mastercode1) as grp,max(mastercode2) as mc, sum(v145) as mqty,"
        cmd = cmd & "(select name from master1 as m where m.code in(select parentgrp from master1 where code=tran2.mastercode1)) as grpname,(select name from master1 as ms where ms.code in (select v4 from tran2 as t where t.mastercode1=tran2.mastercode1)) as unit,"
        cmd = cmd & "sum(v146) as aqty,sum(v147) as sqty, sum(v19) as amount,"
        ' In GROUP mode every row carries the group's own code as partycode, so all customers of
        ' that group fall into the one group column.
        If ReportFilters(2) = "ALL" Then
            cmd = cmd & "v150 as partycode"
        ElseIf ReportFilters(2) = "GROUP" Then
            cmd = cmd & "(select code from master1 where code=" & MasterData.MasterName2Code(ReportFilters(3), 1, 0) & ")as partycode "
        End If
        cmd = cmd & " from tran2 where trantype=1 and"

        If ReportFilters(6) = "Voucher-Wise" Then
            cmd = cmd & " vchno>=" & VoucherNumberLiteral(ReportFilters(7)) & " and vchno<=" & VoucherNumberLiteral(ReportFilters(9)) & " "
        Else
            cmd = cmd & " dated>=" & getDateForDB(CDate(ReportFilters(8)), 0, False) & " and dated<=" & getDateForDB(CDate(ReportFilters(10)), 0, False) & " "
        End If
        If ReportFilters(0) = "ALL" Then
            cmd = cmd & ""
        ElseIf ReportFilters(0) = "GROUP" Then
            ' The group list is followed directly by -1 inside IN(...), so getGroupsMaster's
            ' result has to end with a separator for the SQL to parse.
            cmd = cmd & " and  Mastercode1 in (select code from master1 where parentgrp in (" & getGroupsMaster(ReportFilters(1)) & "-1))"
        End If
        ' "Nett Sale" and "Sales And Sales Return" both select types 9 and 3; any text not listed
        ' here adds no type filter.
        If ReportFilters(14) = "Nett Sale" Then
            cmd = cmd & " and vchtype in(9,3)"
        ElseIf ReportFilters(14) = "Sales And Sales Return" Then
            cmd = cmd & " and vchtype in(9,3)"
        ElseIf ReportFilters(14) = "Sales Only" Then
            cmd = cmd & " and vchtype=9"
        ElseIf ReportFilters(14) = "Sales Return Only" Then
            cmd = cmd & " and vchtype=3"
        End If
        If ReportFilters(4) = "Y" Then
            cmd = cmd & " and mastercode2 in (" & MasterData.MasterName2Code(ReportFilters(5), 11, 0) & ")"
        End If
        If ReportFilters(2) = "GROUP" Then
            cmd = cmd & " and v150 in (select code from master1 where parentgrp in (" & getGroupsMaster(ReportFilters(3)) & "-1))"
        End If
        cmd = cmd & "  group by mastercode1,v150"
        ' With opening items on, masteropnitem rows are appended with zeroes for quantity, amount
        ' and party code, so items with only opening records still produce a row; their unit comes
        ' from master1.v8 rather than tran2.v4.
        If ReportFilters(13) = "Y" Then
            cmd = cmd & " union all"
            cmd = cmd & " select mastercode1,(select name from master1 as m where m.code=masteropnitem.mastercode1) as Iname,(select parentgrp from master1 where code=masteropnitem.mastercode1) as grp,mastercode2,0,(select name from master1 as m where m.code in(select parentgrp from master1 where code=masteropnitem.mastercode1)) as grpname,(select name from master1 as ms where ms.code in (select v8 from master1 as t where t.code=masteropnitem.mastercode1)) as unit,0,0,0,0 from masteropnitem"
            If ReportFilters(4) = "Y" Then
                cmd = cmd & " where mastercode2 in (" & MasterData.MasterName2Code(ReportFilters(5), 11, 0) & ")"
            End If
        End If
        ' Sorting by item code keeps all rows of one item adjacent, which the row-flushing logic
        ' below depends on.
        cmd = cmd & " order by mastercode1"
        Dim prevprdcode As Long
        ' This value is a sentinel meaning no item has been seen yet; it fits within a Long.
        prevprdcode = 3333333333333333333
        Dim prevGroupCode As Long
        prevGroupCode = -1
        Dim totalItemQty As Double
        totalItemQty = 0
        Dim totalItemAmt As Double
        totalItemAmt = 0
        Dim recSalItems As New ADODB.Recordset
        recSalItems = QueryExecutor.RunSqlQueryReturn(cmd, 1)
        reccnt = 1
        If recSalItems.RecordCount > 0 Then
            While Not (recSalItems.EOF)
                ' Checked once per record; when it is set, the partly built row is dropped and
                ' control jumps to the cleanup.
                If AppGlobals.reportAbort = True Then GoTo Label4
                ' reccnt is set to 1 above and counts records reached, so record 4 of 8 shows 50.
                PrgressBar.Value = (reccnt / recSalItems.RecordCount) * 100
                reccnt = reccnt + 1
                ' For a repeat of the last item, prevprdcode becomes -850 so the test below still
                ' admits the record without the flush. A new item instead adds the previous row to
                ' the list, blanks the array and resets the group tracker.
                If prevprdcode <> 3333333333333333333 And prevprdcode = recSalItems.Fields("mastercode1").Value Then
                    prevprdcode = -850
                Else
                    prevGroupCode = -1
                    If prevprdcode <> 3333333333333333333 Then
                        MastList.Items.Add(itm)
                        For i As Integer = 0 To itmArr.Length
                            lstArr(i) = ""
                        Next
                    End If
                End If
                ' Every record reaches this block, either through an item change or through the
                ' -850 marker, and prevprdcode is set back to the current item code inside it.
                If prevprdcode = 3333333333333333333 Or prevprdcode <> recSalItems.Fields("mastercode1").Value Then
                    If ReportFilters(13) = "Y" Then
                        If prevprdcode <> recSalItems.Fields("mastercode1").Value Then
                            lstArr(0) = recSalItems.Fields("grpname").Value
                        Else
                            lstArr(0) = ""
                        End If
                        prevprdcode = recSalItems.Fields("mastercode1").Value
                    Else
                        prevprdcode = recSalItems.Fields("mastercode1").Value
                        If Not IsDBNull(recSalItems.Fields("mastercode1").Value) Then
                            lstArr(0) = recSalItems.Fields("grpname").Value
                        Else
                            lstArr(0) = ""
                        End If
                    End If

                    If Not IsDBNull(recSalItems.Fields("unit").Value) Then
                        lstArr(1) = recSalItems.Fields("unit").Value
                    Else
                        lstArr(1) = ""
                    End If

                    If ReportFilters(12) = "Y" Then
                        ' Columns 2 through Count - 2 exclude Total Amount; a match at column i
                        ' puts quantity in i and amount in i + 1, its paired "Amount" column.
                        For i As Integer = 2 To MastList.Columns.Count - 2
                            If MastList.Columns(i).Text = MasterData.MasterCode2Name(recSalItems.Fields("partycode").Value) Then
                                ' In GROUP mode all party rows of an item land in one column, so
                                ' their values are summed. The first row of the item starts the
                                ' totals and later rows with the same parent group add to them;
                                ' for example, rows of 5 and 3 show 5, then 8.
                                If ReportFilters(2) = "GROUP" Then
                                    If prevGroupCode <> recSalItems.Fields("grp").Value Then
                                        lstArr(i) = mathFormat(recSalItems.Fields("mqty").Value, 2)
                                        totalItemQty = mathFormat(recSalItems.Fields("mqty").Value, 2)

                                        lstArr(i + 1) = mathFormat(recSalItems.Fields("amount").Value, 2)
                                        totalItemAmt = mathFormat(recSalItems.Fields("amount").Value, 2)
                                    Else
                                        totalItemQty = totalItemQty + recSalItems.Fields("mqty").Value
                                        lstArr(i) = mathFormat(totalItemQty, 2)
                                        totalItemAmt = totalItemAmt + recSalItems.Fields("amount").Value
                                        lstArr(i + 1) = mathFormat(totalItemAmt, 2)
                                    End If
                                Else
                                    ' Only the GROUP branch changes the running totals, so in ALL
                                    ' mode they stay zero and the cell shows this record's own
                                    ' sums.
                                    lstArr(i) = mathFormat(recSalItems.Fields("mqty").Value + totalItemQty, 2)
                                    lstArr(i + 1) = mathFormat(recSalItems.Fields("amount").Value + totalItemAmt, 2)
                                End If
                                prevGroupCode = recSalItems.Fields("grp").Value
                            End If
                        Next
                    Else
                        ' Without amount columns the scan runs to Count - 1, which is Total Qty;
                        ' the same group summing applies, to quantity only.
                        For i As Integer = 2 To MastList.Columns.Count - 1
                            If MastList.Columns(i).Text = MasterData.MasterCode2Name(recSalItems.Fields("partycode").Value) Then
                                If ReportFilters(2) = "GROUP" Then
                                    If prevGroupCode <> recSalItems.Fields("grp").Value Then
                                        lstArr(i) = mathFormat(recSalItems.Fields("mqty").Value, 2)
                                        totalItemQty = mathFormat(recSalItems.Fields("mqty").Value, 2)

                                    Else
                                        totalItemQty = totalItemQty + recSalItems.Fields("mqty").Value
                                        lstArr(i) = mathFormat(totalItemQty, 2)
                                    End If
                                Else
                                    lstArr(i) = mathFormat(recSalItems.Fields("mqty").Value, 2)
                                End If
                                prevGroupCode = recSalItems.Fields("grp").Value
                            End If
                        Next
                    End If
                End If
                Dim cmd1 As String
                ' The item total covers the shown customers and MC under the same voucher/date and
                ' sale-type filters.
                cmd1 = "select sum(v145) as mqty,sum(v146) as aqty,sum(v147) as sqty, sum(v19) as amount from tran2"
                ' This runs once per record of the main query, so an item with several party rows
                ' repeats it, and the values from the last run stay in the total cells.
                cmd1 = cmd1 & " where trantype=1 and mastercode1=" & recSalItems.Fields("mastercode1").Value & " "
                If ReportFilters(6) = "Voucher-Wise" Then
                    cmd1 = cmd1 & " and vchno>=" & VoucherNumberLiteral(ReportFilters(7)) & " and vchno<=" & VoucherNumberLiteral(ReportFilters(9)) & " "
                Else
                    cmd1 = cmd1 & " and dated>=" & getDateForDB(CDate(ReportFilters(8)), 0, False) & " and dated<=" & getDateForDB(CDate(ReportFilters(10)), 0, False) & " "
                End If
                If ReportFilters(14) = "Nett Sale" Then
                    cmd1 = cmd1 & " and vchtype in(9,3)"
                ElseIf ReportFilters(14) = "Sales And Sales Return" Then
                    cmd1 = cmd1 & " and vchtype in(9,3)"
                ElseIf ReportFilters(14) = "Sales Only" Then
                    cmd1 = cmd1 & " and vchtype=9"
                ElseIf ReportFilters(14) = "Sales Return Only" Then
                    cmd1 = cmd1 & " and vchtype=3"
                End If
                If ReportFilters(4) = "Y" Then
                    cmd1 = cmd1 & " and mastercode2 in (" & MasterData.MasterName2Code(ReportFilters(5), 11, 0) & ")"
                End If
                If ReportFilters(2) = "GROUP" Then
                    cmd1 = cmd1 & " and v150 in (select code from master1 where parentgrp in (" & getGroupsMaster(ReportFilters(3)) & "-1))"
                End If
                If ReportFilters(13) = "Y" Then
                    cmd = cmd & " union all "
                    cmd = cmd & "select 0 as mqty,0,0,0 as amount from masteropnitem where mastercode1=" & recSalItems.Fields("mastercode1").Value & ""
                End If

                Dim recOpnItems As New ADODB.Recordset


                Dim mqty As Double
                Dim amt As Double


                recOpnItems = QueryExecutor.RunSqlQueryReturn(cmd1, 1)
                ' An aggregate without GROUP BY returns one row, and SUM over no matching lines is
                ' NULL, which is mapped to zero for both values.
                While Not (recOpnItems.EOF)
                    If Not IsDBNull(recOpnItems.Fields("mqty").Value) And Not IsDBNull(recOpnItems.Fields("amount").Value) Then
                        mqty = recOpnItems.Fields("mqty").Value
                        amt = recOpnItems.Fields("amount").Value
                    Else
                        mqty = 0
                        amt = 0
                    End If
                    recOpnItems.MoveNext()
                End While
                ' The totals go in the last one or two columns; with 10 columns and amounts on,
                ' quantity goes to 8 and amount to 9.
                Dim idx As Integer
                If ReportFilters(12) = "Y" Then
                    idx = MastList.Columns.Count - 2
                Else
                    idx = MastList.Columns.Count - 1
                End If
                lstArr(idx) = mathFormat(mqty, 2)
                If ReportFilters(12) = "Y" Then
                    lstArr(idx + 1) = mathFormat(amt, 2)
                End If
                If prevprdcode <> recSalItems.Fields("mastercode1").Value Then
                    MastList.Items.Add(itm)
                    For i As Integer = 0 To itmArr.Length
                        lstArr(i) = ""
                    Next
                End If
                ' The item is rebuilt after every record so it holds the latest state of the
                ' current row; it is added to the list only when the next item starts or after the
                ' loop.
                itm = New ListViewItem(lstArr)

                recSalItems.MoveNext()
            End While
            ' Flushes the last item's row, which the in-loop flush never reaches because no later
            ' item follows it.
            itm = New ListViewItem(lstArr)
            MastList.Items.Add(itm)
            For i As Integer = 0 To itmArr.Length
                lstArr(i) = ""
            Next
        End If
' The early exit, an abort and the normal end all finish here: both flags are set to True, the
' progress bar is hidden and pending UI messages are processed.
Label4:
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Val reads the leading numeric part of the text, so "125A" gives 125 and non-numeric text
    ''' gives 0. Formatting with the invariant culture keeps a dot as the decimal separator, so the
    ''' SQL gets a bare number whatever the machine's locale.
    ''' </summary>
    Private Function VoucherNumberLiteral(ByVal value As Object) As String
        Return Val(value).ToString(Globalization.CultureInfo.InvariantCulture)
    End Function
End Class
