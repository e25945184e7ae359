' Builds an item-wise, party-wise sale analysis in a ListView from the string filters in
' ReportFilters. Slots 0-2 pick items, 3-5 parties, 6-8 MC entries and 9-10 the date range; 11-13
' switch the price, alt and sub columns, 14 picks the ItemWise or Summarized layout and 15 the
' amount basis. The method first lays out columns and header labels, then runs SQL through
' QueryExecutor.RunSqlQueryReturn and turns each recordset row into a ListViewItem whose cells
' follow the column order. Running totals for each numeric column are kept as text in
' Throw_Total_Footer at that column's index. The loops watch AppGlobals.reportAbort, and the
' method ends by raising it and hiding the progress bar.
Partial Public Class SaleAnalysRepModule

    ''' <summary>
    ''' All parameters are ByRef, so changes to ReportReload and Throw_Total_Footer reach the
    ''' caller. Throw_Total_Footer must have slots up to index 10, which is the Amount column when
    ''' flags 11, 12 and 13 are all Y. Index 0 is never written here, and index 1 always holds the
    ''' quantity total.
    ''' </summary>
    Public Sub loadItemWise_PartyWise12(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' Counts the rows read so far and drives the progress bar; it is set back to 1 before each
        ' outer loop.
        Dim tmpCntr1 As Long

        ' Guard against running twice. When auto refresh is ticked and ReportReload is already
        ' True, the call only raises the abort flags and returns, so any loop that checks
        ' reportAbort stops. Otherwise ReportReload is set True, and the next call with refresh
        ' ticked takes this exit path.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True : AppGlobals.reportAbort = True
            ' DoEvents lets the form repaint with the bar hidden before the early return.
            PrgressBar.Visible = False : System.Windows.Forms.Application.DoEvents()
            Exit Sub
        Else
            ReportReload = True
        End If


        LableHading.Text = "Item Wise - Party Wise Sale Analysis"
        ' Both the items and the columns are cleared, because the column set depends on the flags
        ' and can differ from one run to the next.
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()

        Call ClearReportLabels(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        ' The first column holds item names in the Summarized layout and party names in the
        ' ItemWise layout. If slot 14 holds any other value, no name column is added and no rows
        ' are built, because the branch below matches neither case.
        If ReportFilters(14) = "Summarized" Then
            MastList.Columns.Add("Item Name", 220, HorizontalAlignment.Left)
        ElseIf ReportFilters(14) = "ItemWise" Then
            MastList.Columns.Add("Party Name", 220, HorizontalAlignment.Left)
        End If

        ' Columns are added in the same order in which each row fills ListArray and
        ' Throw_Total_Footer. A new column must therefore be inserted at the matching point in
        ' every row-building block below, or the cells shift under the wrong headers.
        MastList.Columns.Add("Qty", 100, HorizontalAlignment.Right)
        MastList.Columns.Add("Unit", 60, HorizontalAlignment.Left)
        If ReportFilters(11) = "Y" Then
            MastList.Columns.Add("Price", 100, HorizontalAlignment.Right)
        End If
        If ReportFilters(12) = "Y" Then
            MastList.Columns.Add("Alt Qty", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Alt Unit", 60, HorizontalAlignment.Left)
        End If
        ' A price per alt unit or per sub unit needs both the price flag and that unit's own flag.
        If ReportFilters(11) = "Y" And ReportFilters(12) = "Y" Then
            MastList.Columns.Add("Alt Price", 100, HorizontalAlignment.Right)
        End If
        If ReportFilters(13) = "Y" Then
            MastList.Columns.Add("Sub Qty", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Sub Unit", 60, HorizontalAlignment.Left)
        End If
        If ReportFilters(11) = "Y" And ReportFilters(13) = "Y" Then
            MastList.Columns.Add("Sub Price", 100, HorizontalAlignment.Right)
        End If
        If ReportFilters(11) = "Y" Then
            MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
        End If

        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        Call LVSmallColum("SalesItemWisePartyWise", MastList)
        ' ListArray(10) gives 11 cells, the widest row: name, Qty, Unit, Price, Alt Qty, Alt Unit,
        ' Alt Price, Sub Qty, Sub Unit, Sub Price and Amount, when slots 11, 12 and 13 are all Y.
        Dim ListArray(10) As String
        Call ClearReportLabels(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        ' Each header label reflects its filter mode. A mode not listed here leaves that label as
        ' it is.
        If ReportFilters(3) = "ONE" Then
            Lbl_Header2.Text = "Party Name : " & ReportFilters(5)
        ElseIf ReportFilters(3) = "ALL" Then
            Lbl_Header2.Text = "Party Name : All "
        ElseIf ReportFilters(3) = "GROUP" Then
            Lbl_Header2.Text = "Party Group- " & ReportFilters(4)
        ElseIf ReportFilters(3) = "SELECTED" Then
            Lbl_Header2.Text = "Party Name : Selected "
        End If
        If ReportFilters(6) = "ONE" Then
            Lbl_Header3.Text = "MC : " & ReportFilters(8)
        ElseIf ReportFilters(6) = "ALL" Then
            Lbl_Header3.Text = "MC : All "
        ElseIf ReportFilters(6) = "GROUP" Then
            Lbl_Header3.Text = "MC Group- " & ReportFilters(7)
        ElseIf ReportFilters(6) = "SELECTED" Then
            Lbl_Header3.Text = "MC Name : Selected "
        End If
        ' The item filter has one more mode than the party and MC filters. With CATEGORY, slot 2
        ' carries the category name in place of an item name.
        If ReportFilters(0) = "ONE" Then
            Lbl_Header4.Text = "Item Name : " & ReportFilters(2)
        ElseIf ReportFilters(0) = "ALL" Then
            Lbl_Header4.Text = "Item Name : All "
        ElseIf ReportFilters(0) = "GROUP" Then
            Lbl_Header4.Text = "Item Group- " & ReportFilters(1)
        ElseIf ReportFilters(0) = "SELECTED" Then
            Lbl_Header4.Text = "Item Name : Selected "
        ElseIf ReportFilters(0) = "CATEGORY" Then
            Lbl_Header4.Text = "Item Category : " & ReportFilters(2)
        End If
        ' The To and From text depends on the company's date type. The second path needs slots 9
        ' and 10 to parse with CDate.
        If AppGlobals.Comp_CompanyDateType = EnglishDate Then
            Lbl_Header5.Text = "From : " & GetEnglishDate(ReportFilters(9)) & " To : " & GetEnglishDate(ReportFilters(10))
        Else
            Lbl_Header5.Text = "From : " & Format(CDate(ReportFilters(9)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(10)), "dd-MM-yyyy")
        End If
        Dim sql0 As String
        ' DrCrVAlue holds the row's amount as chosen by slot 15. It is the numerator for every
        ' price column and the value shown in the Amount column.
        Dim DrCrVAlue As Double = 0
        If ReportFilters(14) = "ItemWise" Then
            ' With one item, a single query returns the rows. Each row is one party, one main unit
            ' and that item, filtered by item name or alias and by the party, MC and date filters.
            If ReportFilters(0) = "ONE" Then
                ' The query sums quantities and v11 into qty, altqty, subqty and amt, and takes
                ' amt1 from GSTSummary. Names come from master1: the main unit from the line's own
                ' v4, and the alt and sub units through the item record's v4 and v8.
                sql0 = " select sum(tran2.v145) as qty ,sum(tran2.v11) as amt, (select sum(actualamt) from GSTSummary as g where g.itemcode=tran2.mastercode1 and vchtype in (9,3)) as amt1 ,sum(tran2.v146) as altqty ,sum(tran2.v147) as subqty , "
                sql0 = sql0 & "(select name from master1 where code =tran2.v4) as mainunit ,"
                sql0 = sql0 & "(select name from master1 where code=tran2.mastercode1) as item,"
                sql0 = sql0 & "(select name from master1 where code in  (select v4 from master1 where code=tran2.mastercode1)) as altunit , "
                sql0 = sql0 & "(select name from master1 where code in  (select v8 from master1 where code=tran2.mastercode1)) as subunit ,  "
                sql0 = sql0 & "(select name from master1 where code = tran1.v1) as party    "
                sql0 = sql0 & " from tran2,tran1 "
                sql0 = sql0 & "  where tran2.vchcode=tran1.vchcode and tran2.vchtype in (9,3) and tran2.trantype=1  "
                ' Single quotes are doubled so a name such as A'B is sent as 'A''B' inside the SQL
                ' literal. A match on either the name or the alias selects the item.
                sql0 = sql0 & " and tran2.mastercode1 in (select code from master1 where  mastertype=6  and (name='" & Replace(ReportFilters(2), "'", "''") & "' or alias='" & Replace(ReportFilters(2), "'", "''") & "') )  "
                ' Party mode ALL adds no condition, so every party is included.
                If ReportFilters(3) = "ONE" Then
                    sql0 = sql0 & " and tran1.v1 in  (select code from master1 where mastertype=2 and  (name='" & Replace(ReportFilters(5), "'", "''") & "' or alias='" & Replace(ReportFilters(5), "'", "''") & "'))  "
                ElseIf ReportFilters(3) = "GROUP" Then
                    ' The IN list always ends with -1 after the helper's output.
                    sql0 = sql0 & " and tran1.v1 in (select code from master1 where mastertype=2 and parentgrp in (" & GroupsStr(ReportFilters(4), False) & "-1))"
                ElseIf ReportFilters(3) = "SELECTED" Then
                    ' SELECTED inserts AppGlobals.TempSelectedAccount into the IN list as it
                    ' stands, so it must already be a comma-separated list of codes.
                    sql0 = sql0 & " and tran1.v1 in (" & AppGlobals.TempSelectedAccount & ")"
                End If
                If ReportFilters(6) = "ONE" Then
                    sql0 = sql0 & " and tran2.mastercode2 in (select code from master1 where  mastertype=11  and (name='" & Replace(ReportFilters(8), "'", "''") & "' or alias='" & Replace(ReportFilters(8), "'", "''") & "') ) "
                ElseIf ReportFilters(6) = "GROUP" Then
                    sql0 = sql0 & "  and tran2.mastercode2 in (select code from master1 where mastertype=11 and parentgrp in (" & groupstr1(ReportFilters(7)) & "-1))   "
                ElseIf ReportFilters(6) = "SELECTED" Then
                    sql0 = sql0 & "  and tran2.mastercode2 in (" & AppGlobals.TempSelectedMC & ")   "
                End If
                ' Both date bounds are inclusive, and both are converted with xDate from slots 9
                ' and 10.
                sql0 = sql0 & "  and tran2.dated >= " & xDate(CDate(ReportFilters(9)), 0, False) & "  and tran2.dated <= " & xDate(CDate(ReportFilters(10)), 0, False) & "  "
                ' Grouping by party, main unit and item means that a party billed in two different
                ' main units for the item gets two rows.
                sql0 = sql0 & " group by tran1.v1 , tran2.v4,tran2.mastercode1 "
                sql0 = sql0 & "  "
                sql0 = sql0 & "  "
                sql0 = sql0 & "  "

                Dim rs0 As New ADODB.Recordset
                rs0 = QueryExecutor.RunSqlQueryReturn(sql0, 1)
                Dim Partystr As String = ""
                Dim rowcnt As Integer = 0
                Dim ListViewfield As ListViewItem
                tmpCntr1 = 1
                ' Adds one ListView row for each recordset row.
                Do While rs0.EOF = False
                    ' The check runs once per row, so setting AppGlobals.reportAbort True from
                    ' elsewhere stops the fill after the current row.
                    If AppGlobals.reportAbort = True Then Exit Sub
                    ' Progress is the share of rows read. For example, the 3rd of 4 rows gives 3 /
                    ' 4 * 100 = 75, and the 1st of 3 gives 33.33, which is stored as 33.
                    PrgressBar.Value = tmpCntr1 / rs0.RecordCount * 100 : tmpCntr1 = tmpCntr1 + 1
                    ' All 11 cells are blanked so that cells for columns that are switched off
                    ' stay empty and nothing carries over from the previous row.
                    ListArray(0) = "" : ListArray(1) = "" : ListArray(2) = "" : ListArray(3) = "" : ListArray(4) = "" : ListArray(5) = "" : ListArray(6) = "" : ListArray(7) = "" : ListArray(8) = "" : ListArray(9) = "" : ListArray(10) = ""
                    DrCrVAlue = 0
                    ' In this branch, a slot 15 value other than these two leaves DrCrVAlue at 0.
                    ' The other branches use amt1 for any value other than Item Basic Amount.
                    If ReportFilters(15) = "Item Basic Amount" Then
                        DrCrVAlue = rs0.Fields("amt").Value
                    ElseIf ReportFilters(15) = "Item Cost Amount" Then
                        DrCrVAlue = rs0.Fields("amt1").Value
                    End If

                    ListArray(0) = rs0.Fields("party").Value

                    ' Quantities are negated before they are shown. A stored sum of -8 displays as
                    ' 8.00, and the same negated value is added to the footer.
                    ListArray(1) = FormatDecimal(rs0.Fields("qty").Value * -1, 2)

                    ' A blank footer slot starts at 0 before the first addition. The total is kept
                    ' as text and read back with CDbl on every row.
                    If Len(Trim(Throw_Total_Footer(1))) = 0 Then Throw_Total_Footer(1) = 0
                    Throw_Total_Footer(1) = FormatDecimal(CDbl(Throw_Total_Footer(1)) + CDbl(rs0.Fields("qty").Value * -1), 2)
                    ListArray(2) = rs0.Fields("mainunit").Value
                    ' rowcnt is the index of the next optional column. Each enabled block writes
                    ' at rowcnt and moves it on. With flags Y, N, Y: Price goes to 3, Sub Qty to
                    ' 4, Sub Unit to 5, Sub Price to 6 and Amount to 7.
                    rowcnt = 3
                    Dim TmpVal As Double = 0
                    If ReportFilters(11) = "Y" Then
                        ' TmpVal is a Double, so the average price keeps its fraction. For example,
                        ' 1000 / 8 shows 125.00 and 1000 / 3 shows 333.33; a zero quantity gives 0.
                        ' The footer for this column adds up these per-row prices.
                        If rs0.Fields("qty").Value <> 0 Then TmpVal = DrCrVAlue / (rs0.Fields("qty").Value * -1)
                        ListArray(rowcnt) = FormatDecimal(TmpVal, 2)
                        If Len(Trim(Throw_Total_Footer(rowcnt))) = 0 Then Throw_Total_Footer(rowcnt) = 0
                        Throw_Total_Footer(rowcnt) = FormatDecimal(CDbl(Throw_Total_Footer(rowcnt)) + TmpVal, 2)
                        rowcnt = rowcnt + 1
                    End If
                    ' Alt quantity and alt unit take two adjacent cells, but only the quantity is
                    ' totalled. A NULL unit name becomes empty text.
                    If ReportFilters(12) = "Y" Then
                        ListArray(rowcnt) = FormatDecimal(rs0.Fields("altqty").Value * -1, 2)
                        If Len(Trim(Throw_Total_Footer(rowcnt))) = 0 Then Throw_Total_Footer(rowcnt) = 0
                        Throw_Total_Footer(rowcnt) = FormatDecimal(CDbl(Throw_Total_Footer(rowcnt)) + CDbl(rs0.Fields("altqty").Value * -1), 2)
                        rowcnt = rowcnt + 1
                        ListArray(rowcnt) = If(IsDBNull(rs0.Fields("altunit").Value), "", CStr(rs0.Fields("altunit").Value))
                        rowcnt = rowcnt + 1
                    End If
                    Dim TmpAltVal As Double
                    ' The price per alt unit divides the same amount by the negated alt quantity.
                    ' For example, an amount of 1200 with altqty -4 gives 1200 / 4 = 300.00, and
                    ' an alt quantity of zero gives 0.
                    If ReportFilters(12) = "Y" And ReportFilters(11) = "Y" Then
                        If rs0.Fields("altqty").Value <> 0 Then
                            TmpAltVal = DrCrVAlue / (rs0.Fields("altqty").Value * -1)
                        Else
                            TmpAltVal = 0
                        End If
                        ListArray(rowcnt) = FormatDecimal(TmpAltVal, 2)
                        If Len(Trim(Throw_Total_Footer(rowcnt))) = 0 Then Throw_Total_Footer(rowcnt) = 0
                        Throw_Total_Footer(rowcnt) = FormatDecimal(CDbl(Throw_Total_Footer(rowcnt)) + TmpAltVal, 2)
                        rowcnt = rowcnt + 1
                    End If
                    If ReportFilters(13) = "Y" Then
                        ListArray(rowcnt) = FormatDecimal(rs0.Fields("subqty").Value * -1, 2)
                        If Len(Trim(Throw_Total_Footer(rowcnt))) = 0 Then Throw_Total_Footer(rowcnt) = 0
                        Throw_Total_Footer(rowcnt) = FormatDecimal(CDbl(Throw_Total_Footer(rowcnt)) + CDbl(rs0.Fields("subqty").Value * -1), 2)
                        rowcnt = rowcnt + 1
                        ListArray(rowcnt) = If(IsDBNull(rs0.Fields("subunit").Value), "", CStr(rs0.Fields("subunit").Value))
                        rowcnt = rowcnt + 1
                    End If
                    Dim TmpSubVal As Double
                    ' The price per sub unit follows the same rule with subqty, for example 900 /
                    ' 3 = 300.00.
                    If ReportFilters(11) = "Y" And ReportFilters(13) = "Y" Then
                        If rs0.Fields("subqty").Value <> 0 Then
                            TmpSubVal = DrCrVAlue / (rs0.Fields("subqty").Value * -1)
                        Else
                            TmpSubVal = 0
                        End If
                        ListArray(rowcnt) = FormatDecimal(TmpSubVal, 2)
                        If Len(Trim(Throw_Total_Footer(rowcnt))) = 0 Then Throw_Total_Footer(rowcnt) = 0
                        Throw_Total_Footer(rowcnt) = FormatDecimal(CDbl(Throw_Total_Footer(rowcnt)) + TmpSubVal, 2)
                        rowcnt = rowcnt + 1
                    End If
                    ' Amount is always the last cell written, at whatever index rowcnt has
                    ' reached, and it is totalled like the quantities.
                    ListArray(rowcnt) = FormatDecimal(DrCrVAlue, 2)
                    If Len(Trim(Throw_Total_Footer(rowcnt))) = 0 Then Throw_Total_Footer(rowcnt) = 0
                    Throw_Total_Footer(rowcnt) = FormatDecimal(CDbl(Throw_Total_Footer(rowcnt)) + DrCrVAlue, 2)
                    ListViewfield = New ListViewItem(ListArray)
                    ' The Tag is a semicolon list: OnePartyOneItem, the party name, the item name,
                    ' then ReportFilters slot 6 onward. Slots 1, 2, 4 and 5 add nothing. With 16
                    ' filter slots the Tag has 13 fields, each ending in a semicolon.
                    ListViewfield.Tag = "OnePartyOneItem;"
                    For I As Integer = 0 To ReportFilters.Count - 1
                        If I = 0 Then
                            ListViewfield.Tag = ListViewfield.Tag & rs0.Fields("party").Value & ";"
                        ElseIf I = 3 Then
                            ListViewfield.Tag = ListViewfield.Tag & rs0.Fields("item").Value & ";"
                        ElseIf I > 5 Then
                            ListViewfield.Tag = ListViewfield.Tag & ReportFilters(I) & ";"
                        End If
                    Next I
                    MastList.Items.Add(ListViewfield)

                    rs0.MoveNext()
                Loop
            ElseIf ReportFilters(0) = "ALL" Or ReportFilters(0) = "GROUP" Or ReportFilters(0) = "SELECTED" Then

                sql0 = ""
                If ReportFilters(0) = "ALL" Then
                    ' For ALL, the item list comes from lines with vchtype 9 only. It leaves out
                    ' vouchers whose tran1 row has adjrectype 25 or 8 with vchtype 2 or 9. GROUP
                    ' and SELECTED take vchtype 9 and 3.
                    sql0 = " select mastercode1 , (select name from master1 where code= tran2.mastercode1) as item from tran2 where trantype=1 and vchcode not in(select vchcode from tran1 as t where t.adjrectype in(25,8) and t.vchtype in(2,9)) and vchtype=9 group by mastercode1"
                ElseIf ReportFilters(0) = "GROUP" Then
                    sql0 = " select mastercode1 , (select name from master1 where code= tran2.mastercode1) as item"
                    sql0 = sql0 & " from tran2 "
                    sql0 = sql0 & "  where vchtype in (9,3) and trantype=1  "
                    ' The group's IN list, built by groupstr2 from slot 1, also ends with -1.
                    sql0 = sql0 & "  and mastercode1 in (select code from master1 where parentgrp in (" & groupstr2(ReportFilters(1)) & "-1  ))  "
                    sql0 = sql0 & " group by mastercode1  "
                ElseIf ReportFilters(0) = "SELECTED" Then
                    sql0 = " select mastercode1 , (select name from master1 where code= tran2.mastercode1) as item"
                    sql0 = sql0 & " from tran2 "
                    sql0 = sql0 & "  where vchtype in (9,3) and trantype=1  "
                    sql0 = sql0 & "  and mastercode1 in (" & AppGlobals.TempSelectedItem & ")  "
                    sql0 = sql0 & " group by mastercode1  "
                ElseIf ReportFilters(0) = "CATEGORY" Then
                    sql0 = " select mastercode1 , (select name from master1 where code= tran2.mastercode1) as item"
                    sql0 = sql0 & " from tran2 "
                    sql0 = sql0 & "  where vchtype in (9,3) and trantype=1  "
                    sql0 = sql0 & "  and mastercode1 in (select mastercode from mastercategory where  catecode = " & MasterData.MasterName2Code(ReportFilters(2), 121, 0) & ""
                    sql0 = sql0 & " group by mastercode1  "
                End If


                Dim rs0 As New ADODB.Recordset
                rs0 = QueryExecutor.RunSqlQueryReturn(sql0, 1)
                Dim Partystr As String = ""
                Dim rowcnt As Integer = 0
                ' oldItemcode starts at a value that the first item code is compared against, so
                ' the first item gets its banner row.
                Dim oldItemcode As Long = 1000000000000000
                Dim ListViewfield As ListViewItem
                tmpCntr1 = 1
                Do While rs0.EOF = False
                    If AppGlobals.reportAbort = True Then Exit Sub
                    ' The progress bar counts items from the outer query, not the party rows added
                    ' under each item.
                    PrgressBar.Value = tmpCntr1 / rs0.RecordCount * 100 : tmpCntr1 = tmpCntr1 + 1
                    ListArray(0) = "" : ListArray(1) = "" : ListArray(2) = "" : ListArray(3) = "" : ListArray(4) = "" : ListArray(5) = "" : ListArray(6) = "" : ListArray(7) = "" : ListArray(8) = "" : ListArray(9) = "" : ListArray(10) = ""
                    ' The item query groups by mastercode1, so consecutive codes always differ and
                    ' each item is preceded by its banner row.
                    If oldItemcode <> rs0.Fields("mastercode1").Value Then
                        ListArray(0) = "*******  " & rs0.Fields("item").Value & "  *******  "
                    End If
                    oldItemcode = rs0.Fields("mastercode1").Value
                    Dim ListViewfield1 As ListViewItem
                    ListViewfield1 = New ListViewItem(ListArray)
                    ' The banner row is added before the detail query runs, and it has no Tag. An
                    ' item whose detail query returns no rows therefore appears as a banner alone.
                    MastList.Items.Add(ListViewfield1)

                    Dim rs1 As New ADODB.Recordset
                    Dim sql1 As String
                    ' This is the same query as in the one-item branch, but the item is fixed by
                    ' the code from the outer row. The party, MC and date filters apply to each
                    ' item separately.
                    sql1 = " select sum(tran2.v145) as qty ,sum (tran2.v11) as amt,  (select sum(actualamt) from GSTSummary as g where g.itemcode=tran2.mastercode1 and vchtype in (9,3))  as amt1 ,sum(tran2.v146) as altqty ,sum(tran2.v147) as subqty , "
                    sql1 = sql1 & "(select name from master1 where code =tran2.v4) as mainunit ,"
                    sql1 = sql1 & "(select name from master1 where code=tran2.mastercode1) as item,"
                    sql1 = sql1 & "(select name from master1 where code in  (select v4 from master1 where code=tran2.mastercode1)) as altunit , "
                    sql1 = sql1 & "(select name from master1 where code in  (select v8 from master1 where code=tran2.mastercode1)) as subunit ,  "
                    sql1 = sql1 & "(select name from master1 where code = tran1.v1) as party    "
                    sql1 = sql1 & " from tran2,tran1 "
                    sql1 = sql1 & "  where tran2.vchcode=tran1.vchcode and tran2.vchtype in (9,3) and tran2.trantype=1  "

                    ' The code is placed into the SQL directly as a number, so no quoting is
                    ' needed.
                    sql1 = sql1 & " and tran2.mastercode1 in (" & rs0.Fields("mastercode1").Value & ")   "


                    If ReportFilters(3) = "ONE" Then
                        sql1 = sql1 & " and tran1.v1 in  (select code from master1 where mastertype=2 and  (name='" & Replace(ReportFilters(5), "'", "''") & "' or alias='" & Replace(ReportFilters(5), "'", "''") & "'))  "
                    ElseIf ReportFilters(3) = "GROUP" Then
                        sql1 = sql1 & " and tran1.v1 in (select code from master1 where mastertype=2 and parentgrp in (" & GroupsStr(ReportFilters(4), False) & "-1))"
                    ElseIf ReportFilters(3) = "SELECTED" Then
                        sql1 = sql1 & " and tran1.v1 in (" & AppGlobals.TempSelectedAccount & ")"
                    End If

                    If ReportFilters(6) = "ONE" Then
                        sql1 = sql1 & " and tran2.mastercode2 in (select code from master1 where  mastertype=11  and (name='" & Replace(ReportFilters(8), "'", "''") & "' or alias='" & Replace(ReportFilters(8), "'", "''") & "') ) "
                    ElseIf ReportFilters(6) = "GROUP" Then
                        sql1 = sql1 & "  and tran2.mastercode2 in (select code from master1 where mastertype=11 and parentgrp in (" & groupstr1(ReportFilters(7)) & "-1))   "
                    ElseIf ReportFilters(6) = "SELECTED" Then
                        sql1 = sql1 & "  and tran2.mastercode2 in (" & AppGlobals.TempSelectedMC & ")   "
                    End If
                    sql1 = sql1 & "  and tran2.dated >= " & xDate(CDate(ReportFilters(9)), 0, False) & "  and tran2.dated <= " & xDate(CDate(ReportFilters(10)), 0, False) & "  "

                    sql1 = sql1 & " group by tran1.v1 , tran2.v4,tran2.mastercode1 "
                    sql1 = sql1 & "  "
                    sql1 = sql1 & "  "
                    sql1 = sql1 & "  "
                    ' Each item runs its own query, so the number of round trips grows with the
                    ' number of items.
                    rs1 = QueryExecutor.RunSqlQueryReturn(sql1, 1)
                    Dim Partyvar As Object
                    ' The inner loop has no abort check. All party rows of the current item are
                    ' added before the outer loop can stop.
                    Do While rs1.EOF = False
                        ListArray(0) = "" : ListArray(1) = "" : ListArray(2) = "" : ListArray(3) = "" : ListArray(4) = "" : ListArray(5) = "" : ListArray(6) = "" : ListArray(7) = "" : ListArray(8) = "" : ListArray(9) = "" : ListArray(10) = ""
                        DrCrVAlue = 0
                        ' In this branch, any slot 15 value other than Item Basic Amount selects
                        ' amt1.
                        If ReportFilters(15) = "Item Basic Amount" Then
                            DrCrVAlue = rs1.Fields("amt").Value
                        Else
                            DrCrVAlue = rs1.Fields("amt1").Value
                        End If
                        Partyvar = rs1.Fields("party").Value
                        ListArray(0) = rs1.Fields("party").Value
                        ListArray(1) = FormatDecimal(rs1.Fields("qty").Value * -1, 2)
                        If Len(Trim(Throw_Total_Footer(1))) = 0 Then Throw_Total_Footer(1) = 0
                        Throw_Total_Footer(1) = FormatDecimal(CDbl(Throw_Total_Footer(1)) + CDbl(rs1.Fields("qty").Value * -1), 2)
                        ListArray(2) = rs1.Fields("mainunit").Value
                        ' From here the cells and footer totals are filled with the same column
                        ' walk as in the one-item branch, so both blocks must change together.
                        rowcnt = 3
                        Dim TmpVal As Double = 0
                        If ReportFilters(11) = "Y" Then
                            If rs1.Fields("qty").Value <> 0 Then TmpVal = DrCrVAlue / (rs1.Fields("qty").Value * -1)
                            ListArray(rowcnt) = FormatDecimal(TmpVal, 2)
                            If Len(Trim(Throw_Total_Footer(rowcnt))) = 0 Then Throw_Total_Footer(rowcnt) = 0
                            Throw_Total_Footer(rowcnt) = FormatDecimal(CDbl(Throw_Total_Footer(rowcnt)) + TmpVal, 2)
                            rowcnt = rowcnt + 1
                        End If
                        If ReportFilters(12) = "Y" Then
                            ListArray(rowcnt) = FormatDecimal(rs1.Fields("altqty").Value * -1, 2)
                            If Len(Trim(Throw_Total_Footer(rowcnt))) = 0 Then Throw_Total_Footer(rowcnt) = 0
                            Throw_Total_Footer(rowcnt) = FormatDecimal(CDbl(Throw_Total_Footer(rowcnt)) + CDbl(rs1.Fields("altqty").Value * -1), 2)
                            rowcnt = rowcnt + 1
                            ListArray(rowcnt) = If(IsDBNull(rs1.Fields("altunit").Value), "", CStr(rs1.Fields("altunit").Value))
                            rowcnt = rowcnt + 1
                        End If
                        Dim TmpAltVal As Double
                        If ReportFilters(12) = "Y" And ReportFilters(11) = "Y" Then
                            If rs1.Fields("altqty").Value <> 0 Then
                                TmpAltVal = DrCrVAlue / (rs1.Fields("altqty").Value * -1)
                            Else
                                TmpAltVal = 0
                            End If
                            ListArray(rowcnt) = FormatDecimal(TmpAltVal, 2)
                            If Len(Trim(Throw_Total_Footer(rowcnt))) = 0 Then Throw_Total_Footer(rowcnt) = 0
                            Throw_Total_Footer(rowcnt) = FormatDecimal(CDbl(Throw_Total_Footer(rowcnt)) + TmpAltVal, 2)
                            rowcnt = rowcnt + 1
                        End If
                        If ReportFilters(13) = "Y" Then
                            ListArray(rowcnt) = FormatDecimal(rs1.Fields("subqty").Value * -1, 2)
                            If Len(Trim(Throw_Total_Footer(rowcnt))) = 0 Then Throw_Total_Footer(rowcnt) = 0
                            Throw_Total_Footer(rowcnt) = FormatDecimal(CDbl(Throw_Total_Footer(rowcnt)) + CDbl(rs1.Fields("subqty").Value * -1), 2)
                            rowcnt = rowcnt + 1
                            ListArray(rowcnt) = If(IsDBNull(rs1.Fields("subunit").Value), "", CStr(rs1.Fields("subunit").Value))
                            rowcnt = rowcnt + 1
                        End If
                        Dim TmpSubVal As Double
                        If ReportFilters(13) = "Y" And ReportFilters(11) = "Y" Then
                            If rs1.Fields("subqty").Value <> 0 Then
                                TmpSubVal = DrCrVAlue / (rs1.Fields("subqty").Value * -1)
                            Else
                                TmpSubVal = 0
                            End If
                            ListArray(rowcnt) = FormatDecimal(TmpSubVal, 2)
                            If Len(Trim(Throw_Total_Footer(rowcnt))) = 0 Then Throw_Total_Footer(rowcnt) = 0
                            Throw_Total_Footer(rowcnt) = FormatDecimal(CDbl(Throw_Total_Footer(rowcnt)) + TmpSubVal, 2)
                            rowcnt = rowcnt + 1
                        End If
                        ListArray(rowcnt) = FormatDecimal(DrCrVAlue, 2)
                        If Len(Trim(Throw_Total_Footer(rowcnt))) = 0 Then Throw_Total_Footer(rowcnt) = 0
                        Throw_Total_Footer(rowcnt) = FormatDecimal(CDbl(Throw_Total_Footer(rowcnt)) + DrCrVAlue, 2)
                        ListViewfield = New ListViewItem(ListArray)
                        ' The Tag has the same layout as in the one-item branch: prefix, party
                        ' name, item name, then filter slots 6 onward.
                        ListViewfield.Tag = "OnePartyOneItem;"
                        For I As Integer = 0 To ReportFilters.Count - 1
                            If I = 0 Then
                                ListViewfield.Tag = ListViewfield.Tag & rs1.Fields("party").Value & ";"
                            ElseIf I = 3 Then
                                ListViewfield.Tag = ListViewfield.Tag & rs1.Fields("item").Value & ";"
                            ElseIf I > 5 Then
                                ListViewfield.Tag = ListViewfield.Tag & ReportFilters(I) & ";"
                            End If
                        Next I
                        MastList.Items.Add(ListViewfield)
                        rs1.MoveNext()
                    Loop
                    rs0.MoveNext()
                Loop
            End If

        ElseIf ReportFilters(14) = "Summarized" Then

            ' The Summarized layout runs a single query with one row per item and main unit. Here
            ' amt1 is the sum of v151 rather than the GSTSummary figure used by the ItemWise
            ' layout.
            sql0 = " select  sum(v145) as qty ,sum(v146) as altqty , sum(v147) as subqty , mastercode1 , sum(v11) as amt,sum(v151) as amt1 , sum(v6) as altprice , sum(v9) as subprice"
            sql0 = sql0 & "  , (select name from master1 where code=tran2.mastercode1) as itemname "
            sql0 = sql0 & "  ,  (select name from master1 where code=tran2.v4) as mainunit "
            sql0 = sql0 & "  , (select name from master1 where code in  (select v4 from master1 where code=tran2.mastercode1)) as altunit "
            sql0 = sql0 & "  , (select name from master1 where code in  (select v8 from master1 where code=tran2.mastercode1)) as subunit "
            ' The WHERE clause is built from fragments that each end with "and", and the fixed
            ' vchtype condition closes it. Any mix of ONE, GROUP or SELECTED filters therefore
            ' gives valid text, and ALL modes add nothing.
            sql0 = sql0 & "   from tran2 where "
            If ReportFilters(3) = "ONE" Then
                sql0 = sql0 & "   vchcode in (select vchcode  from tran1 where v1 in (select code from master1 where mastertype=2 and  (name='" & Replace(ReportFilters(5), "'", "''") & "' or alias='" & Replace(ReportFilters(5), "'", "''") & "')) and vchtype=9  )  and "
            ElseIf ReportFilters(3) = "GROUP" Then
                sql0 = sql0 & "   vchcode in (select vchcode  from tran1 where v1 in (select code from master1 where mastertype=2 and parentgrp in (" & GroupsStr(ReportFilters(4), False) & "-1)))  and "
            ElseIf ReportFilters(3) = "SELECTED" Then
                sql0 = sql0 & "   vchcode in (select vchcode  from tran1 where v1 in (" & AppGlobals.TempSelectedAccount & "))  and "
            End If
            If ReportFilters(0) = "ONE" Then
                sql0 = sql0 & "  mastercode1 in (select code from master1 where  mastertype=6  and (name='" & Replace(ReportFilters(2), "'", "''") & "' or alias='" & Replace(ReportFilters(2), "'", "''") & "') ) and "
            ElseIf ReportFilters(0) = "GROUP" Then
                sql0 = sql0 & "  mastercode1 in (select code from master1 where mastertype=6 and parentgrp in (" & groupstr2(ReportFilters(1)) & "-1))  and"
            ElseIf ReportFilters(0) = "SELECTED" Then
                sql0 = sql0 & "  mastercode1 in (" & AppGlobals.TempSelectedItem & ")  and"
            End If
            If ReportFilters(6) = "ONE" Then
                sql0 = sql0 & "   mastercode2 in (select code from master1 where  mastertype=11  and (name='" & Replace(ReportFilters(8), "'", "''") & "' or alias='" & Replace(ReportFilters(8), "'", "''") & "') ) and  "
            ElseIf ReportFilters(6) = "GROUP" Then
                sql0 = sql0 & "  mastercode2 in (select code from master1 where mastertype=11 and parentgrp in (" & groupstr1(ReportFilters(7)) & "-1)) and   "
            ElseIf ReportFilters(6) = "SELECTED" Then
                sql0 = sql0 & "  mastercode2 in (" & AppGlobals.TempSelectedMC & ") and   "
            End If
            sql0 = sql0 & " vchtype in (9,3) and trantype=1 "
            sql0 = sql0 & "  and dated >= " & xDate(CDate(ReportFilters(9)), 0, False) & "  and dated <= " & xDate(CDate(ReportFilters(10)), 0, False) & "  "
            ' Grouping by item and v4 gives an item two rows when it was sold in two main units.
            sql0 = sql0 & "  group by mastercode1 ,v4"
            Dim rs0 As New ADODB.Recordset
            rs0 = QueryExecutor.RunSqlQueryReturn(sql0, 1)
            Dim Partystr As String = ""
            Dim rowcnt As Integer = 0
            Dim ListViewfield As ListViewItem
            tmpCntr1 = 1
            ' Each recordset row becomes one ListView row, with the item name in the first column.
            Do While rs0.EOF = False
                If AppGlobals.reportAbort = True Then Exit Sub
                PrgressBar.Value = tmpCntr1 / rs0.RecordCount * 100 : tmpCntr1 = tmpCntr1 + 1
                ListArray(0) = "" : ListArray(1) = "" : ListArray(2) = "" : ListArray(3) = "" : ListArray(4) = "" : ListArray(5) = "" : ListArray(6) = "" : ListArray(7) = "" : ListArray(8) = "" : ListArray(9) = "" : ListArray(10) = ""
                DrCrVAlue = 0
                ' Any slot 15 value other than Item Basic Amount selects amt1, the summed v151.
                If ReportFilters(15) = "Item Basic Amount" Then
                    DrCrVAlue = rs0.Fields("amt").Value
                Else
                    DrCrVAlue = rs0.Fields("amt1").Value
                End If
                ' In this layout the first cell is the item name, not a party name.
                ListArray(0) = rs0.Fields("itemname").Value

                ListArray(1) = FormatDecimal(rs0.Fields("qty").Value * -1, 2)
                If Len(Trim(Throw_Total_Footer(1))) = 0 Then Throw_Total_Footer(1) = 0
                Throw_Total_Footer(1) = FormatDecimal(CDbl(Throw_Total_Footer(1)) + CDbl(rs0.Fields("qty").Value * -1), 2)
                ListArray(2) = rs0.Fields("mainunit").Value
                ' The cells are filled with the same column walk as in the ItemWise layout,
                ' starting at index 3.
                rowcnt = 3
                If ReportFilters(11) = "Y" Then
                    ' The price keeps its fraction, and a zero quantity gives 0, as in the ItemWise rows.
                    Dim TmpVal As Double = 0
                    If rs0.Fields("qty").Value <> 0 Then TmpVal = DrCrVAlue / (rs0.Fields("qty").Value * -1)
                    ListArray(rowcnt) = FormatDecimal(TmpVal, 2)
                    If Len(Trim(Throw_Total_Footer(rowcnt))) = 0 Then Throw_Total_Footer(rowcnt) = 0
                    Throw_Total_Footer(rowcnt) = FormatDecimal(CDbl(Throw_Total_Footer(rowcnt)) + TmpVal, 2)
                    rowcnt = rowcnt + 1
                End If
                If ReportFilters(12) = "Y" Then
                    ListArray(rowcnt) = FormatDecimal(rs0.Fields("altqty").Value * -1, 2)
                    If Len(Trim(Throw_Total_Footer(rowcnt))) = 0 Then Throw_Total_Footer(rowcnt) = 0
                    Throw_Total_Footer(rowcnt) = FormatDecimal(CDbl(Throw_Total_Footer(rowcnt)) + CDbl(rs0.Fields("altqty").Value * -1), 2)
                    rowcnt = rowcnt + 1
                    ListArray(rowcnt) = If(IsDBNull(rs0.Fields("altunit").Value), "", CStr(rs0.Fields("altunit").Value))
                    rowcnt = rowcnt + 1
                End If
                ' Each price block declares its own TmpVal inside its If, so a value from the
                ' main-unit price cannot carry into the alt or sub price.
                If ReportFilters(11) = "Y" And ReportFilters(12) = "Y" Then
                    Dim TmpVal As Double = 0
                    If rs0.Fields("altqty").Value <> 0 Then TmpVal = DrCrVAlue / (rs0.Fields("altqty").Value * -1)
                    ListArray(rowcnt) = FormatDecimal(TmpVal, 2)
                    If Len(Trim(Throw_Total_Footer(rowcnt))) = 0 Then Throw_Total_Footer(rowcnt) = 0
                    Throw_Total_Footer(rowcnt) = FormatDecimal(CDbl(Throw_Total_Footer(rowcnt)) + TmpVal, 2)
                    rowcnt = rowcnt + 1
                End If
                If ReportFilters(13) = "Y" Then
                    ListArray(rowcnt) = FormatDecimal(rs0.Fields("subqty").Value * -1, 2)
                    If Len(Trim(Throw_Total_Footer(rowcnt))) = 0 Then Throw_Total_Footer(rowcnt) = 0
                    Throw_Total_Footer(rowcnt) = FormatDecimal(CDbl(Throw_Total_Footer(rowcnt)) + CDbl(rs0.Fields("subqty").Value * -1), 2)
                    rowcnt = rowcnt + 1
                    ListArray(rowcnt) = If(IsDBNull(rs0.Fields("subunit").Value), "", CStr(rs0.Fields("subunit").Value))
                    rowcnt = rowcnt + 1
                End If
                If ReportFilters(13) = "Y" And ReportFilters(11) = "Y" Then
                    Dim TmpVal As Double = 0
                    If rs0.Fields("subqty").Value <> 0 Then TmpVal = DrCrVAlue / (rs0.Fields("subqty").Value * -1)
                    ListArray(rowcnt) = FormatDecimal(TmpVal, 2)
                    If Len(Trim(Throw_Total_Footer(rowcnt))) = 0 Then Throw_Total_Footer(rowcnt) = 0
                    Throw_Total_Footer(rowcnt) = FormatDecimal(CDbl(Throw_Total_Footer(rowcnt)) + TmpVal, 2)
                    rowcnt = rowcnt + 1
                End If
                ListArray(rowcnt) = FormatDecimal(DrCrVAlue, 2)
                If Len(Trim(Throw_Total_Footer(rowcnt))) = 0 Then Throw_Total_Footer(rowcnt) = 0
                Throw_Total_Footer(rowcnt) = FormatDecimal(CDbl(Throw_Total_Footer(rowcnt)) + DrCrVAlue, 2)
                ListViewfield = New ListViewItem(ListArray)
                ' The Tag layout depends on the party mode, and each layout starts with its own
                ' number and name. The receiving code reads fields by position, so their order
                ' must be kept.
                If ReportFilters(3) = "ONE" Then
                    ' With one party, the Tag holds the item name before the party name taken from
                    ' slot 5, followed by filter slots 6 onward.
                    ListViewfield.Tag = 5555 & ";" & "OnePartyOneItem;"
                    For I As Integer = 0 To ReportFilters.Count - 1
                        If I = 0 Then
                            ListViewfield.Tag = ListViewfield.Tag & rs0.Fields("itemname").Value & ";"
                        ElseIf I = 3 Then
                            ListViewfield.Tag = ListViewfield.Tag & ReportFilters(5) & ";"
                        ElseIf I > 5 Then
                            ListViewfield.Tag = ListViewfield.Tag & ReportFilters(I) & ";"
                        End If
                    Next I
                ElseIf ReportFilters(3) = "ALL" Then
                    ' With all parties, the Tag carries the item name, then Y with the MC name or
                    ' N with M, then the two dates, two fixed texts, five N flags, and finally
                    ' slots 12, 13 and 11 in that order.
                    ListViewfield.Tag = 5556 & ";" & "SalesOneItemAllParties" & ";"
                    ListViewfield.Tag = ListViewfield.Tag & rs0.Fields("itemname").Value & ";"
                    If ReportFilters(6) = "ONE" Then
                        ListViewfield.Tag = ListViewfield.Tag & "Y" & ";" & ReportFilters(8) & ";"
                    Else
                        ListViewfield.Tag = ListViewfield.Tag & "N" & ";" & "M" & ";"
                    End If
                    ListViewfield.Tag = ListViewfield.Tag & ReportFilters(9) & ";" & ReportFilters(10) & ";" & "Sales And Sales Return" & ";" & "Name" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & ReportFilters(12) & ";" & ReportFilters(13) & ";" & ReportFilters(11) & ";"
                ElseIf ReportFilters(3) = "GROUP" Then
                    ' With a party group, the group name from slot 4 is placed before the item
                    ' name. The rest matches the all-parties Tag.
                    ListViewfield.Tag = 5557 & ";" & "SalesOneItemGroupofParties;" & ReportFilters(4) & ";" & rs0.Fields("itemname").Value & ";"
                    If ReportFilters(6) = "ONE" Then
                        ListViewfield.Tag = ListViewfield.Tag & "Y" & ";" & ReportFilters(8) & ";"
                    Else
                        ListViewfield.Tag = ListViewfield.Tag & "N" & ";" & "M" & ";"
                    End If
                    ListViewfield.Tag = ListViewfield.Tag & ReportFilters(9) & ";" & ReportFilters(10) & ";" & "Sales And Sales Return" & ";" & "Name" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & ReportFilters(12) & ";" & ReportFilters(13) & ";" & ReportFilters(11) & ";"
                End If


                ' With party mode SELECTED, none of the branches above sets a Tag, so the row is
                ' added without one.
                MastList.Items.Add(ListViewfield)
                rs0.MoveNext()
            Loop
        End If

        ' These flags are set on the normal end as on the early exit. reportAbort stays True, so a
        ' later call adds rows only if it is cleared before its loops start.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        ' DoEvents lets the form repaint the finished list and the hidden bar before control
        ' returns.
        System.Windows.Forms.Application.DoEvents()
    End Sub

End Class
