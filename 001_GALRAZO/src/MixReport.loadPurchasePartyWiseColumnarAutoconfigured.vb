' Builds a columnar party-wise purchase grid in a ListView, with one row per party, one column per
' item (optionally paired with an amount column) and total columns at the end. An item query
' supplies the column headers. A grouped tran2 query then returns one row per item and party. The
' loop folds consecutive rows of the same party into one ListViewItem and adds it to the list when
' the party changes. ReportFilters is read by fixed index. AppGlobals.reportAbort lets the loop
' stop early, and every path ends at the shared cleanup under label.
Imports ADODB

Partial Public Class MixReport


    ''' <summary>
    ''' ReportFilters indexes used here: 0-2 are the party mode and names, 3-5 the item mode and
    ''' names, 6-7 the MC flag and name, 8-9 the date range, 11 the unit, 12 the amount-columns
    ''' flag, 13 the include-group-parties flag and 14 the voucher type choice.
    ''' </summary>
    Public Sub loadPurchasePartyWiseColumnarAutoconfigured(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As System.Windows.Forms.CheckBox, ByRef ReportReload As Boolean)
        Dim tmpcnt As Long
        Dim tsql As String
        ' A rebuild happens only when the refresh box is unchecked or ReportReload is still False;
        ' otherwise just the cleanup under label runs.
        If RefreshReport.Checked And ReportReload Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else

            ' Setting ReportReload here makes the next call take the short path above while the
            ' refresh box stays checked.
            ReportReload = True
            LableHading.Text = "Party Wise Purchase Analysis"
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()


            disply_heading(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            Dim tsql1 As String
            ' Selects the items (mastertype 6) whose names become column headers, using the same
            ' mode in ReportFilters(3) as the item filter on the main query; ALL takes every item
            ' that appears on tran2 rows with trantype 1 and vchtype 2.
            If ReportFilters(3) = "ALL" Then
                tsql1 = "select code,name from master1 as m where m.code in(select mastercode1 from tran2 as t where t.trantype=1 and t.vchtype=2) and mastertype=6"
            ElseIf ReportFilters(3) = "GROUP" Then
                tsql1 = "select code,name from master1 as m where m.Parentgrp=" & MasterData.MasterName2Code(ReportFilters(4), 6, 0) & " and mastertype=6"
            ElseIf ReportFilters(3) = "ONE" Then
                tsql1 = "select code,name from master1 as m where m.code=" & MasterData.MasterName2Code(ReportFilters(5), 6, 0) & " and mastertype=6"
            ElseIf ReportFilters(3) = "SELECTED" Then
                tsql1 = "select code,name from master1 as m where m.code in(" & AppGlobals.TempSelectedItem & ") and mastertype=6"
            ElseIf ReportFilters(3) = "CATEGORY" Then
                tsql1 = "select code,name from master1 as m where m.code in(select mastercode from mastercategory where catecode=" & MasterData.MasterName2Code(ReportFilters(5), 121, 0) & ") and mastertype=6"
            End If

            Dim RsTempTable As New ADODB.Recordset
            RsTempTable = QueryExecutor.RunSqlQueryReturn(tsql1, 1)
            Dim I, J As Integer

            I = 0
            J = 0
            Dim HeadColumn(), ItemName() As String
            ' Each array gets one slot more than the headers need (RecordCount*2+1 or
            ' RecordCount+1); the column loop below stops at Length-2, so that trailing empty slot
            ' never becomes a column.
            If ReportFilters(12) = "Y" Then
                ReDim HeadColumn(RsTempTable.RecordCount * 2)
            Else
                ReDim HeadColumn(RsTempTable.RecordCount)
            End If

            ReDim ItemName(RsTempTable.RecordCount)
            If RsTempTable.RecordCount > 0 Then
                Dim K As Integer
                For K = 0 To RsTempTable.RecordCount - 1
                    If ReportFilters(12) = "Y" Then
                        HeadColumn(I) = RsTempTable.Fields("name").Value
                        HeadColumn(I + 1) = "Amount"
                        I = I + 2
                    Else
                        HeadColumn(I) = RsTempTable.Fields("name").Value
                        I = I + 1
                    End If
                    RsTempTable.MoveNext()
                Next
            End If

            disply_heading(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

            MastList.Columns.Add("Party", 300, HorizontalAlignment.Left)
            ' With 3 items and amounts on, HeadColumn has 7 slots. Indices 0-5 become columns 1-6
            ' as name/Amount pairs, and Total Qty and Total Amount land at 7 and 8, so
            ' Columns.Count is Length+2. With amounts off, it is Length+1 and Total Qty sits at
            ' index Length.
            For I = 0 To HeadColumn.Length - 2
                MastList.Columns.Add(HeadColumn(I), 100, HorizontalAlignment.Right)

            Next
            MastList.Columns.Add("Total Qty.", 100, HorizontalAlignment.Right)
            If ReportFilters(12) = "Y" Then
                MastList.Columns.Add("Total Amount", 100, HorizontalAlignment.Right)
            End If

            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True
            If ReportFilters(0) = "ALL" Then
                Lbl_Header2.Text = "All Party "
            ElseIf ReportFilters(0) = "GROUP" Then
                Lbl_Header2.Text = "Party Group : " & ReportFilters(1)
            ElseIf ReportFilters(0) = "ONE" Then
                Lbl_Header2.Text = "Party Name : " & ReportFilters(2)
            ElseIf ReportFilters(0) = "SELECTED" Then
                Lbl_Header2.Text = "Selected Party"
            ElseIf ReportFilters(0) = "CATEGORY" Then
                Lbl_Header2.Text = "Party Category : " & ReportFilters(2)
            End If

            If ReportFilters(3) = "ALL" Then
                Lbl_Header3.Text = "All Items "
            ElseIf ReportFilters(3) = "GROUP" Then
                Lbl_Header3.Text = "Item Group : " & ReportFilters(4)
            ElseIf ReportFilters(3) = "ONE" Then
                Lbl_Header3.Text = "Item Name : " & ReportFilters(5)
            ElseIf ReportFilters(3) = "SELECTED" Then
                Lbl_Header3.Text = "Selected Item"
            ElseIf ReportFilters(3) = "CATEGORY" Then
                Lbl_Header3.Text = "Item Category : " & ReportFilters(5)
            End If

            If ReportFilters(6) = "Y" Then
                Lbl_Header4.Text = "MC : " & ReportFilters(7)
            Else
                Lbl_Header4.Text = "All MCs"
            End If

            ' Under a financial-year date type, the dates go through PV; otherwise they are
            ' printed as day-month-year.
            If AppGlobals.Comp_CompanyDateType = Finyear Then
                Lbl_Header5.Text = "Date From : " & PV(CDate(ReportFilters(8))) & " To : " & PV(CDate(ReportFilters(9)))
            Else
                Lbl_Header5.Text = "Date From : " & Format(CDate(ReportFilters(8)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(9)), "dd-MM-yyyy")
            End If
            ' IT holds the cells of the row being built and is reused for every party; it is sized
            ' well past the highest column index, which is Length+1.
            Dim IT(HeadColumn.Length + 10) As String
            Dim Index As Integer
            Dim ITM As New ListViewItem
            Dim CurrentVchcode As Long
            Dim tmpstr As String
            Dim tmprec As ADODB.Recordset
            Index = 0
            ' Returns one row per item and party. Quantities are summed in three units (v145,
            ' v146, v147) and the amount from v151, for trantype 1 within the inclusive date
            ' range. Vouchers that tran1 marks with adjrectype 25 or 8 and vchtype 2 or 9 are left
            ' out.
            tsql = "select  mastercode1,v150,(select name from master1 as m where m.code=tran2.v150) as partyname,sum(v145) as mqty, sum(v146) as aqty, sum(v147) as sqty,sum(v151) as amount"
            tsql = tsql & " from tran2"

            tsql = tsql & " where trantype=1 and vchcode not in(select vchcode from tran1 as t where t.adjrectype in(25,8) and t.vchtype in(2,9)) and dated>=" & DateToSql(CDate(ReportFilters(8)), 0, False) & " and dated<=" & DateToSql(CDate(ReportFilters(9)), 0, False) & ""
            If ReportFilters(0) = "ALL" Then
                tsql = tsql & ""
            ElseIf ReportFilters(0) = "GROUP" Then
                ' The -1 appended after the helper's code string keeps the IN list non-empty when
                ' the helper returns nothing.
                tsql = tsql & " and  v150 in (select code from master1 where Parentgrp in (" & MastercodeString(ReportFilters(1), False) & "-1))"
            ElseIf ReportFilters(0) = "ONE" Then
                tsql = tsql & " and v150 = " & MasterData.MasterName2Code(ReportFilters(2), 2, 0) & ""
            ElseIf ReportFilters(0) = "SELECTED" Then
                tsql = tsql & " and v150 in ( " & AppGlobals.TempSelectedAccount & ") "
            ElseIf ReportFilters(0) = "CATEGORY" Then
                tsql = tsql & " and v150 in (select mastercode from mastercategory where catecode=" & MasterData.MasterName2Code(ReportFilters(2), 101, 0) & ") "
            End If


            If ReportFilters(3) = "ALL" Then
                tsql = tsql & ""
            ElseIf ReportFilters(3) = "GROUP" Then
                tsql = tsql & " and  Mastercode1 in (select code from master1 where parentgrp in (" & stritemgroupcodestring(ReportFilters(4)) & "-1))"
            ElseIf ReportFilters(3) = "ONE" Then
                tsql = tsql & " and Mastercode1 = " & MasterData.MasterName2Code(ReportFilters(5), 6, 0) & ""
            ElseIf ReportFilters(3) = "SELECTED" Then
                tsql = tsql & " and Mastercode1 in ( " & AppGlobals.TempSelectedItem & ") "
            ElseIf ReportFilters(3) = "CATEGORY" Then
                tsql = tsql & " and Mastercode1 in (select mastercode from mastercategory where catecode=" & MasterData.MasterName2Code(ReportFilters(5), 121, 0) & ") "
            End If

            ' Nett Purchase and Purchase And Purchase Return both take vchtype 2 and 10; any other
            ' value adds no voucher-type condition.
            If ReportFilters(14) = "Nett Purchase" Then
                tsql = tsql & " and vchtype in(2,10)"
            ElseIf ReportFilters(14) = "Purchase And Purchase Return" Then
                tsql = tsql & " and vchtype in(2,10)"
            ElseIf ReportFilters(14) = "Purchase Only" Then
                tsql = tsql & " and vchtype=2"
            ElseIf ReportFilters(14) = "Purchase Return Only" Then
                tsql = tsql & " and vchtype=10"
            End If

            If ReportFilters(6) = "Y" Then
                ' The MC choice restricts mastercode2 to the single code looked up from the name
                ' in ReportFilters(7).
                tsql = tsql & " and mastercode2 in (" & MasterData.MasterName2Code(ReportFilters(7), 11, 0) & ")"
            End If

            tsql = tsql & " group by mastercode1,v150"
            ' Without the union, rows are ordered by party code so each party's item rows arrive
            ' together, which the row-merging loop below relies on.
            If ReportFilters(13) <> "Y" Then
                tsql = tsql & " order by v150"
            End If

            ' When ReportFilters(13) is Y, every party (mastertype 2) under the group named in
            ' ReportFilters(1) is appended with zero sums and item code 0, whatever mode
            ' ReportFilters(0) holds. The whole result is then ordered by party name, so parties
            ' without purchases still get a row.
            If ReportFilters(13) = "Y" Then
                tsql = tsql & " union all"
                tsql = tsql & " select 0,code as v150,name as partyname,0,0,0,0 from master1 where mastertype=2 and Parentgrp in (" & MastercodeString(ReportFilters(1), False) & "-1) order by partyname"
            End If
            ' Sentinel meaning no party has been started yet, so the first row does not push an
            ' empty ListViewItem.
            CurrentVchcode = 3333333333333333333
            RsTempTable.Close()
            RsTempTable = New ADODB.Recordset
            RsTempTable = QueryExecutor.RunSqlQueryReturn(tsql, 1)

            tmpcnt = 1
            If RsTempTable.RecordCount > 0 Then
                Do While Not RsTempTable.EOF
                    ' Checked once per row; rows already added stay in the list, and control jumps
                    ' to the shared cleanup.
                    If AppGlobals.reportAbort Then
                        RsTempTable.Close()
                        GoTo label
                    End If
                    ' Progress is a percentage of rows read: with 4 rows it shows 25, 50, 75 and
                    ' 100.
                    PrgressBar.Value = tmpcnt / RsTempTable.RecordCount * 100
                    tmpcnt = tmpcnt + 1


                    Dim PartyCode As Long = 0
                    ' A null party code is treated as party 0, and such rows get an empty name in
                    ' cell 0.
                    If Not IsDBNull(RsTempTable.Fields("v150").Value) Then PartyCode = RsTempTable.Fields("v150").Value

                    ' Same party as the previous row: the row stays open, and CurrentVchcode is
                    ' set to -850 so the block below still runs and adds this row's item cell to
                    ' IT without clearing it.
                    If Not CurrentVchcode = 3333333333333333333 And CurrentVchcode = PartyCode Then
                        CurrentVchcode = -850

                    Else
                        ' A new party: the row finished for the previous party is added and its
                        ' cells are cleared. Clearing IT(0..Length) covers every cell except Total
                        ' Amount, which is rewritten on every row anyway.
                        If Not CurrentVchcode = 3333333333333333333 Then
                            MastList.Items.Add(ITM)
                            For J = 0 To HeadColumn.Length
                                IT(J) = ""
                            Next
                        End If
                    End If
                    If CurrentVchcode = 3333333333333333333 Or CurrentVchcode <> PartyCode Then
                        ' Both branches put the party name in cell 0 and record PartyCode as the
                        ' current party.
                        If ReportFilters(13) = "Y" Then

                            If CurrentVchcode <> PartyCode And Not IsDBNull(RsTempTable.Fields("v150").Value) Then
                                IT(0) = RsTempTable.Fields("partyname").Value
                            Else
                                IT(0) = ""
                            End If
                            CurrentVchcode = PartyCode
                        Else
                            CurrentVchcode = PartyCode

                            If Not IsDBNull(RsTempTable.Fields("v150").Value) = True Then
                                IT(0) = RsTempTable.Fields("partyname").Value
                            Else
                                IT(0) = ""
                            End If
                        End If



                        ' The item cell is found by matching column header text against the name
                        ' of this row's item code, and ReportFilters(11) picks which summed unit
                        ' is shown; with amounts on, the amount goes in the column right after the
                        ' item. Example with amounts off and items A, B, C: rows (A,P), (C,P),
                        ' (A,Q) fill P's cells 1 and 3, P's row is added when Q starts, and Q's
                        ' row is added after the loop.
                        If ReportFilters(12) = "Y" Then
                            For index2 = 1 To MastList.Columns.Count - 2
                                If MastList.Columns(index2).Text = MasterData.MasterCode2Name(RsTempTable.Fields("mastercode1").Value) Then
                                    If ReportFilters(11) = "Main" Then
                                        IT(index2) = FormatDecimal(RsTempTable.Fields("mqty").Value, 2)
                                        IT(index2 + 1) = FormatDecimal(RsTempTable.Fields("amount").Value, 2)
                                    ElseIf ReportFilters(11) = "Alternate" Then
                                        IT(index2) = FormatDecimal(RsTempTable.Fields("aqty").Value, 2)
                                        IT(index2 + 1) = FormatDecimal(RsTempTable.Fields("amount").Value, 2)
                                    ElseIf ReportFilters(11) = "Sub" Then
                                        IT(index2) = FormatDecimal(RsTempTable.Fields("sqty").Value, 2)
                                        IT(index2 + 1) = FormatDecimal(RsTempTable.Fields("amount").Value, 2)
                                    End If

                                End If
                            Next

                        Else

                            For index2 = 1 To MastList.Columns.Count - 1
                                If MastList.Columns(index2).Text = MasterData.MasterCode2Name(RsTempTable.Fields("mastercode1").Value) Then

                                    If ReportFilters(11) = "Main" Then
                                        IT(index2) = FormatDecimal(RsTempTable.Fields("mqty").Value, 2)
                                    ElseIf ReportFilters(11) = "Alternate" Then
                                        IT(index2) = FormatDecimal(RsTempTable.Fields("aqty").Value, 2)
                                    ElseIf ReportFilters(11) = "Sub" Then
                                        IT(index2) = FormatDecimal(RsTempTable.Fields("sqty").Value, 2)
                                    End If

                                End If

                            Next
                        End If

                    End If

                    ' The total columns come from a separate sum per party over the same date
                    ' range and voucher types, without the item or MC conditions. The total
                    ' quantity always uses the main unit v145, whatever ReportFilters(11) selects.
                    Dim TotalQty, toatlamount As Double
                    tmpstr = "select sum(v145) as mqty,sum(v146) as aqty,sum(v147) as sqty, sum(v151) as amount from tran2"
                    tmpstr = tmpstr & " where trantype=1 and vchcode not in(select vchcode from tran1 as t where t.adjrectype in(25,8) and t.vchtype in(2,9)) and v150=" & PartyCode & " and dated>=" & DateToSql(CDate(ReportFilters(8)), 0, False) & " and dated<=" & DateToSql(CDate(ReportFilters(9)), 0, False) & " "

                    If ReportFilters(14) = "Nett Purchase" Then
                        tmpstr = tmpstr & " and vchtype in(2,10)"
                    ElseIf ReportFilters(14) = "Purchase And Purchase Return" Then
                        tmpstr = tmpstr & " and vchtype in(2,10)"
                    ElseIf ReportFilters(14) = "Purchase Only" Then
                        tmpstr = tmpstr & " and vchtype=2"
                    ElseIf ReportFilters(14) = "Purchase Return Only" Then
                        tmpstr = tmpstr & " and vchtype=10"
                    End If

                    tmprec = New ADODB.Recordset
                    tmprec = QueryExecutor.RunSqlQueryReturn(tmpstr, 1)
                    Do While Not tmprec.EOF
                        ' If either sum is null, as when the party has no matching rows, both
                        ' totals are set to zero.
                        If Not IsDBNull(tmprec.Fields("mqty").Value) = True And Not IsDBNull(tmprec.Fields("amount").Value) = True Then
                            TotalQty = tmprec.Fields("mqty").Value
                            toatlamount = tmprec.Fields("amount").Value
                        Else
                            TotalQty = 0
                            toatlamount = 0
                        End If
                        tmprec.MoveNext()
                    Loop
                    tmprec.Close()
                    ' Total Qty is the last column, or the second to last when the Total Amount
                    ' column follows it.
                    If ReportFilters(12) = "Y" Then
                        Index = MastList.Columns.Count - 2
                    Else
                        Index = MastList.Columns.Count - 1
                    End If

                    IT(Index) = FormatDecimal(TotalQty, 2)
                    If ReportFilters(12) = "Y" Then

                        IT(Index + 1) = FormatDecimal(toatlamount, 2)

                    End If
                    If Not CurrentVchcode = PartyCode Then
                        MastList.Items.Add(ITM)
                        For J = 0 To HeadColumn.Length
                            IT(J) = ""
                        Next
                    End If
                    ' The ListViewItem is rebuilt from IT after every row, so it always holds the
                    ' party's cells gathered so far; it is only added when the party changes or
                    ' the loop ends.
                    ITM = New ListViewItem(IT)
                    RsTempTable.MoveNext()


                Loop

                ' The last party's row is never added inside the loop, so it is added here.
                ITM = New ListViewItem(IT)
                MastList.Items.Add(ITM)

                For J = 0 To HeadColumn.Length
                    IT(J) = ""
                Next
            End If
            RsTempTable.Close()

        End If
' Shared cleanup for the short path, an abort and normal completion: it sets both global flags,
' hides the progress bar and lets pending UI messages run.
label:
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()

    End Sub

End Class
