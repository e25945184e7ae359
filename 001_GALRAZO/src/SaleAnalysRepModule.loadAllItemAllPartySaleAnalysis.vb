' Fills a ListView with a sales analysis grid built from ADODB queries over tran2, tran1 and
' master1. It has two layouts: one row per item for Summarized, or, for ItemWise, a starred banner
' row per item followed by one row per party. The column layout is fixed first from the flags in
' ReportFilters. Each data row is then written through a running column index, so values land
' under the matching headers. Running column totals go into Throw_Total_Footer, the array passed
' to headerfooter before any columns are built. The shared flags tmpentercnt and reportAbort, plus
' the ByRef ReportReload, coordinate with the caller: reportAbort is polled per row to stop early,
' and ReportReload guards repeat loads while RefreshReport is checked.
Imports ADODB
Partial Public Class SaleAnalysRepModule
    ''' <summary>
    ''' ReportFilters is read by position: 0 is the scope (ONE, ALL, GROUP, SELECTED), 1 the group
    ''' name, 2 the single name, 3 and 4 the from and to dates, 5, 6 and 7 the Y flags for price,
    ''' alternate and sub columns, and 8 the layout (Summarized or ItemWise). Throw_Total_Footer is
    ''' indexed by the same column number as the grid, so each footer slot lines up under its
    ''' column.
    ''' </summary>
    Public Sub loadAllItemAllPartySaleAnalysis(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As System.Windows.Forms.Label, ByRef Lbl_Header3 As System.Windows.Forms.Label, ByRef Lbl_Header4 As System.Windows.Forms.Label, ByRef Lbl_Header5 As System.Windows.Forms.Label, ByRef Lbl_Footer1 As System.Windows.Forms.Label, ByRef Lbl_Footer2 As System.Windows.Forms.Label, ByRef Lbl_Footer3 As System.Windows.Forms.Label, ByRef Lbl_Footer4 As System.Windows.Forms.Label, ByRef SelectedMaster() As String, ByRef RefreshReport As System.Windows.Forms.CheckBox, ByRef ReportReload As Boolean)
        Dim RecordCnt As Long
        Dim qrystr, PreItemName As String
        Dim rs, rs1 As ADODB.Recordset
        Dim number As Long
        Dim MastListitem As ListViewItem
        Dim RoWData() As String
        Dim i As Integer
        Dim ItemCode As Long
        Dim ColNumber As Integer
        Dim TmpAmt, TmpAltAmt, TmpSubAmt As Double
        Dim PartyName As Object

        ' When RefreshReport is checked and a load has already happened, the call only puts the
        ' shared flags and progress bar into their finished state and returns, leaving the current
        ' grid untouched.
        If RefreshReport.Checked = True And ReportReload = True Then
            tmpentercnt = True
            reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            Exit Sub
        End If
        ' Set before building, so the next call made with RefreshReport checked takes the early
        ' return above.
        ReportReload = True

        LableHading.Text = "All Item All Party Sales Analysis"
        ' Rows and columns are both cleared because the column set depends on the filters of each
        ' call.
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()
        headerfooter(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        ' A layout value other than Summarized or ItemWise adds no name column and fills no rows
        ' below, leaving only the numeric headers.
        If ReportFilters(8) = "Summarized" Then
            MastList.Columns.Add("Item Name", 220, HorizontalAlignment.Left)
        ElseIf ReportFilters(8) = "ItemWise" Then
            MastList.Columns.Add("Party Name", 220, HorizontalAlignment.Left)
        End If
        MastList.Columns.Add("Qty", 100, HorizontalAlignment.Right)
        MastList.Columns.Add("Unit", 60, HorizontalAlignment.Left)
        ' Headers are added in the same order the row loops fill RoWData: name, qty, unit, price,
        ' alt qty, alt unit, alt price, sub qty, sub unit, sub price, amount. Each derived price
        ' column needs both the price flag and its own quantity flag.
        If ReportFilters(5) = "Y" Then
            MastList.Columns.Add("Price", 100, HorizontalAlignment.Right)
        End If
        If ReportFilters(6) = "Y" Then
            MastList.Columns.Add("Alt Qty", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Alt Unit", 60, HorizontalAlignment.Left)
        End If
        If ReportFilters(5) = "Y" And ReportFilters(6) = "Y" Then
            MastList.Columns.Add("Alt Price", 100, HorizontalAlignment.Right)
        End If
        If ReportFilters(7) = "Y" Then
            MastList.Columns.Add("Sub Qty", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Sub Unit", 60, HorizontalAlignment.Left)
        End If
        If ReportFilters(5) = "Y" And ReportFilters(7) = "Y" Then
            MastList.Columns.Add("Sub Price", 100, HorizontalAlignment.Right)
        End If

        MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)

        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True

        Call changeViewHeading("AllItemAllPartySaleAnalysis", MastList)
        ' Eleven slots, one per possible column; slots beyond the active columns stay blank.
        ReDim RoWData(10)
        Dim cnt As Integer = 0
        ' ALL matches none of the query branches below, so it adds no condition on mastercode2.
        If ReportFilters(0) = "ONE" Then
            Lbl_Header2.Text = "MC : " & ReportFilters(2)
        ElseIf ReportFilters(0) = "ALL" Then
            Lbl_Header2.Text = "MC : All "
        ElseIf ReportFilters(0) = "GROUP" Then
            Lbl_Header2.Text = "MC Group- " & ReportFilters(1)
        ElseIf ReportFilters(0) = "SELECTED" Then
            Lbl_Header2.Text = "MC : Selected"
        End If
        ' Dates are shown through AD2BS for this date type, otherwise as dd-MM-yyyy.
        If Comp_CompanyDateType = CDateTypeAD Then
            Lbl_Header3.Text = "From : " & AD2BS(CDate(ReportFilters(3))) & " To : " & AD2BS(CDate(ReportFilters(4)))
        Else
            Lbl_Header3.Text = "From : " & Format(CDate(ReportFilters(3)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(4)), "dd-MM-yyyy")
        End If
        If ReportFilters(8) = "ItemWise" Then
            ' Grouping by mastercode1 gives one row per distinct item code, and each drives a
            ' second query for that item's party rows.
            qrystr = " select mastercode1 , (select name from master1 where code= tran2.mastercode1) as item from tran2 where trantype=1 and vchtype=9 group by mastercode1"
            ' Start value that no item code is expected to equal, so the first item gets a banner
            ' row; because the query is grouped by code, each later code also differs from the one
            ' before.
            ItemCode = 1000000000000000
            rs = New ADODB.Recordset
            rs = AppGlobals.RunSqlQueryReturn(qrystr, 1)
            RecordCnt = 1
            While rs.EOF = False
                If reportAbort = True Then rs.Close() : Exit Sub
                ' Percent done, e.g. the 3rd of 12 records gives 25.
                PrgressBar.Value = RecordCnt / rs.RecordCount * 100
                RecordCnt = RecordCnt + 1
                RoWData(0) = ""   'Item 
                RoWData(1) = ""   'qty
                RoWData(2) = ""   'unit
                RoWData(3) = ""   'Price
                RoWData(4) = ""   'AltQty
                RoWData(5) = ""   'AltUnit
                RoWData(6) = ""   'AltPrice
                RoWData(7) = ""   'sub qty
                RoWData(8) = ""   'sub unit
                RoWData(9) = ""   'sub price
                RoWData(10) = ""   'Amount
                ' The banner row carries only the starred item name in column 0, with every other
                ' slot blank.
                If ItemCode <> rs.Fields("mastercode1").Value Then
                    RoWData(0) = "*******  " & rs.Fields("item").Value & "  *******  "
                End If
                ItemCode = rs.Fields("mastercode1").Value
                MastListitem = New ListViewItem(RoWData)
                MastList.Items.Add(MastListitem)
                ' Per-party totals for the current item. Quantities and amount are summed while
                ' the name lookups resolve codes against master1. The alt and sub unit names come
                ' from the item's own master record (its v4 and v8), while the main unit comes
                ' from the transaction's v4.
                qrystr = " select sum(tran2.v145) as qty ,sum (tran2.v19) as amt ,sum(tran2.v146) as altqty ,sum(tran2.v147) as subqty , "
                qrystr = qrystr & "(select name from master1 where code =tran2.v4) as mainunit ,"
                qrystr = qrystr & "(select name from master1 where code=tran2.mastercode1) as item,"
                qrystr = qrystr & "(select name from master1 where code in  (select v4 from master1 where code=tran2.mastercode1)) as altunit , "
                qrystr = qrystr & "(select name from master1 where code in  (select v8 from master1 where code=tran2.mastercode1)) as subunit ,  "
                qrystr = qrystr & "(select name from master1 where code = tran1.v1) as party    "
                qrystr = qrystr & " from tran2,tran1 "
                qrystr = qrystr & "  where tran2.vchcode=tran1.vchcode and tran2.vchtype=9 and tran2.trantype=1  "
                qrystr = qrystr & " and tran2.mastercode1 in (" & rs.Fields("mastercode1").Value & ")   "
                If ReportFilters(0) = "ONE" Then
                    ' Matches on name or alias, with quotes doubled by SqlStringLiteralText so a
                    ' value such as A'B stays inside the literal.
                    qrystr = qrystr & " and tran2.mastercode2 in (select code from master1 where  mastertype=11  and (name='" & SqlStringLiteralText(ReportFilters(2)) & "' or alias='" & SqlStringLiteralText(ReportFilters(2)) & "') ) "
                ElseIf ReportFilters(0) = "GROUP" Then
                    ' The literal -1 follows whatever MastGrpNameCode returns, so an empty result
                    ' still yields the valid list (-1).
                    qrystr = qrystr & "  and tran2.mastercode2 in (select code from master1 where mastertype=11 and parentgrp in (" & MastGrpNameCode(ReportFilters(1)) & "-1))   "
                ElseIf ReportFilters(0) = "SELECTED" Then
                    ' TempSelectedMC is a shared list string placed into the IN clause as it
                    ' stands.
                    qrystr = qrystr & "  and tran2.mastercode2 in (" & TempSelectedMC & ") "
                End If
                ' Both date bounds are inclusive.
                qrystr = qrystr & "  and tran2.dated >= " & FromDate(CDate(ReportFilters(3)), 0, False) & "  and tran2.dated <= " & FromDate(CDate(ReportFilters(4)), 0, False) & "  "
                ' One output row per party and main unit, so a party that bought the item in two
                ' main units appears twice.
                qrystr = qrystr & " group by tran1.v1 , tran2.v4,tran2.mastercode1 "
                rs1 = New ADODB.Recordset
                rs1 = AppGlobals.RunSqlQueryReturn(qrystr, 1)
                While rs1.EOF = False
                    RoWData(0) = "" '"Party Name"
                    RoWData(1) = "" '"qty"
                    RoWData(2) = "" '"unit"
                    RoWData(3) = "" '"Price"
                    RoWData(4) = "" '"AltQty"
                    RoWData(5) = "" '"AltUnit"
                    RoWData(6) = "" '"AltPrice"
                    RoWData(7) = "" '"Sub-Qty"
                    RoWData(8) = "" '"Sub-Unit"
                    RoWData(9) = "" '"Sub-Price"
                    RoWData(10) = "" '"Amount"
                    PartyName = rs1.Fields("party").Value
                    RoWData(0) = rs1.Fields("party").Value
                    ' Stored quantity and amount are negated for display and totals, e.g. a stored
                    ' -10 shows as 10.
                    RoWData(1) = roundOff(-1 * rs1.Fields("qty").Value, 2)
                    ' A blank footer slot is seeded with 0 before adding, so the first row's value
                    ' starts the total.
                    If Len(Trim(Throw_Total_Footer(1))) = 0 Then Throw_Total_Footer(1) = 0
                    Throw_Total_Footer(1) = roundOff(Throw_Total_Footer(1) + (-1 * rs1.Fields("qty").Value), 2)
                    RoWData(2) = rs1.Fields("mainunit").Value
                    ' ColNumber is the next free column, and each optional block advances it only
                    ' when its columns exist. With price and sub on and alt off: price 3, sub qty
                    ' 4, sub unit 5, sub price 6, amount 7.
                    ColNumber = 3
                    If ReportFilters(5) = "Y" Then
                        ' Amount and quantity are both taken with their stored sign, so the signs
                        ' cancel, e.g. -500 / -10 gives 50.
                        ' A zero quantity gives a price of 0 instead of dividing.
                        If rs1.Fields("qty").Value <> 0 Then
                            TmpAmt = rs1.Fields("amt").Value / rs1.Fields("qty").Value
                        Else
                            TmpAmt = 0
                        End If
                        RoWData(ColNumber) = roundOff(TmpAmt, 2)
                        If Len(Trim(Throw_Total_Footer(ColNumber))) = 0 Then Throw_Total_Footer(ColNumber) = 0
                        ' The footer for a price column is the sum of the per-row prices, not a
                        ' price derived from the totals.
                        Throw_Total_Footer(ColNumber) = roundOff(Throw_Total_Footer(ColNumber) + TmpAmt, 2)
                        ColNumber = ColNumber + 1
                    End If
                    If ReportFilters(6) = "Y" Then
                        RoWData(ColNumber) = roundOff(-1 * rs1.Fields("altqty").Value, 2)
                        If Len(Trim(Throw_Total_Footer(ColNumber))) = 0 Then Throw_Total_Footer(ColNumber) = 0
                        Throw_Total_Footer(ColNumber) = roundOff(Throw_Total_Footer(ColNumber) + (-1 * rs1.Fields("altqty").Value), 2)
                        ColNumber = ColNumber + 1
                        ' A NULL unit leaves the pre-cleared blank, but ColNumber still advances
                        ' so later columns stay aligned.
                        If IsDBNull(rs1.Fields("altunit").Value) = False Then RoWData(ColNumber) = rs1.Fields("altunit").Value
                        ColNumber = ColNumber + 1
                    End If
                    If ReportFilters(5) = "Y" And ReportFilters(6) = "Y" Then
                        ' Price per alternate unit, with the same zero guard as the main price.
                        If rs1.Fields("altqty").Value <> 0 Then
                            TmpAltAmt = rs1.Fields("amt").Value / rs1.Fields("altqty").Value
                        Else
                            TmpAltAmt = 0
                        End If
                        RoWData(ColNumber) = roundOff(TmpAltAmt, 2)
                        If Len(Trim(Throw_Total_Footer(ColNumber))) = 0 Then Throw_Total_Footer(ColNumber) = 0
                        Throw_Total_Footer(ColNumber) = roundOff(Throw_Total_Footer(ColNumber) + TmpAltAmt, 2)
                        ColNumber = ColNumber + 1
                    End If
                    If ReportFilters(7) = "Y" Then
                        RoWData(ColNumber) = roundOff(-1 * rs1.Fields("subqty").Value, 2)
                        If Len(Trim(Throw_Total_Footer(ColNumber))) = 0 Then Throw_Total_Footer(ColNumber) = 0
                        Throw_Total_Footer(ColNumber) = roundOff(Throw_Total_Footer(ColNumber) + (-1 * rs1.Fields("subqty").Value), 2)
                        ColNumber = ColNumber + 1
                        If IsDBNull(rs1.Fields("subunit").Value) = False Then RoWData(ColNumber) = rs1.Fields("subunit").Value
                        ColNumber = ColNumber + 1
                    End If
                    If ReportFilters(5) = "Y" And ReportFilters(7) = "Y" Then
                        If rs1.Fields("subqty").Value <> 0 Then
                            TmpSubAmt = rs1.Fields("amt").Value / rs1.Fields("subqty").Value
                        Else
                            TmpSubAmt = 0
                        End If
                        RoWData(ColNumber) = roundOff(TmpSubAmt, 2)
                        If Len(Trim(Throw_Total_Footer(ColNumber))) = 0 Then Throw_Total_Footer(ColNumber) = 0
                        Throw_Total_Footer(ColNumber) = roundOff(Throw_Total_Footer(ColNumber) + TmpSubAmt, 2)
                        ColNumber = ColNumber + 1
                    End If
                    ' The amount always goes to the last active column, wherever ColNumber has
                    ' reached.
                    RoWData(ColNumber) = roundOff(-1 * rs1.Fields("amt").Value, 2)
                    If Len(Trim(Throw_Total_Footer(ColNumber))) = 0 Then Throw_Total_Footer(ColNumber) = 0
                    Throw_Total_Footer(ColNumber) = roundOff(Throw_Total_Footer(ColNumber) + (-1 * rs1.Fields("amt").Value), 2)
                    MastListitem = New ListViewItem(RoWData)
                    ' The tag holds a marker, the party and item names, then every filter value,
                    ' each followed by a semicolon; e.g. nine filters give twelve fields.
                    MastListitem.Tag = "OnePartyOneItem" & ";" & rs1.Fields("party").Value & ";" & rs1.Fields("item").Value & ";"
                    For i = 0 To ReportFilters.Count - 1 'This Loop create Tag value for Grid Click value
                        MastListitem.Tag = MastListitem.Tag & ReportFilters(i) & ";"
                    Next
                    MastList.Items.Add(MastListitem)
                    rs1.MoveNext()
                End While
                ' The inner recordset is closed for each item before the outer one moves on.
                rs1.Close()
                rs.MoveNext()
            End While
            rs.Close()
        ElseIf ReportFilters(8) = "Summarized" Then
            ' One row per item and main unit across all parties. The scope fragment is placed
            ' first in the WHERE clause, and each fragment ends with "and" so the fixed conditions
            ' can follow.
            qrystr = " select  sum(v145) as qty ,sum(v146) as altqty , sum(v147) as subqty , mastercode1 , sum(v19) as amt , sum(v6) as altprice , sum(v9) as subprice"
            qrystr = qrystr & ",(select name from master1 where code=tran2.mastercode1) as itemname "
            qrystr = qrystr & ",(select name from master1 where code=tran2.v4) as mainunit "
            qrystr = qrystr & ",(select name from master1 where code in  (select v4 from master1 where code=tran2.mastercode1)) as altunit "
            qrystr = qrystr & ",(select name from master1 where code in  (select v8 from master1 where code=tran2.mastercode1)) as subunit "
            qrystr = qrystr & "   from tran2 where "
            If ReportFilters(0) = "ONE" Then
                qrystr = qrystr & "   mastercode2 in (select code from master1 where  mastertype=11  and (name='" & SqlStringLiteralText(ReportFilters(2)) & "' or alias='" & SqlStringLiteralText(ReportFilters(2)) & "') ) and  "
            ElseIf ReportFilters(0) = "GROUP" Then
                qrystr = qrystr & "  mastercode2 in (select code from master1 where mastertype=11 and parentgrp in (" & MastGrpNameCode(ReportFilters(1)) & "-1)) and   "
            ElseIf ReportFilters(0) = "SELECTED" Then
                qrystr = qrystr & "  mastercode2 in (" & TempSelectedMC & ") and "
            End If
            qrystr = qrystr & "  vchtype in (9,3) and trantype=1 "
            qrystr = qrystr & "  and dated >= " & FromDate(CDate(ReportFilters(3)), 0, False) & "  and dated <= " & FromDate(CDate(ReportFilters(4)), 0, False) & "  "
            qrystr = qrystr & "  group by mastercode1 ,v4"
            rs = New ADODB.Recordset
            rs = AppGlobals.RunSqlQueryReturn(qrystr, 1)
            Dim PreItemName1 As String = ""
            RecordCnt = 1
            While rs.EOF = False
                ' An abort leaves at once, before the current row is added.
                If reportAbort = True Then Exit Sub
                PrgressBar.Value = RecordCnt / rs.RecordCount * 100
                RecordCnt = RecordCnt + 1
                RoWData(0) = "" '"Item Name"
                RoWData(1) = "" '"qty"
                RoWData(2) = "" '"unit"
                RoWData(3) = "" '"Price"
                RoWData(4) = "" '"AltQty"
                RoWData(5) = "" '"AltUnit"
                RoWData(6) = "" '"AltPrice"
                RoWData(7) = "" '"Sub-Qty"
                RoWData(8) = "" '"Sub-Unit"
                RoWData(9) = "" '"Sub-Price"
                RoWData(10) = "" '"Amount"

                RoWData(0) = rs.Fields("itemname").Value
                RoWData(1) = roundOff(-1 * rs.Fields("qty").Value, 2)
                If Len(Trim(Throw_Total_Footer(1))) = 0 Then Throw_Total_Footer(1) = 0
                Throw_Total_Footer(1) = roundOff(Throw_Total_Footer(1) + (-1 * rs.Fields("qty").Value), 2)
                RoWData(2) = rs.Fields("mainunit").Value
                ColNumber = 3
                If ReportFilters(5) = "Y" Then
                    If rs.Fields("qty").Value <> 0 Then
                        TmpAmt = rs.Fields("amt").Value / rs.Fields("qty").Value
                    Else
                        TmpAmt = 0
                    End If
                    RoWData(ColNumber) = roundOff(TmpAmt, 2)
                    If Len(Trim(Throw_Total_Footer(ColNumber))) = 0 Then Throw_Total_Footer(ColNumber) = 0
                    Throw_Total_Footer(ColNumber) = roundOff(Throw_Total_Footer(ColNumber) + TmpAmt, 2)
                    ColNumber = ColNumber + 1
                End If
                If ReportFilters(6) = "Y" Then
                    RoWData(ColNumber) = roundOff(-1 * rs.Fields("altqty").Value, 2)
                    If Len(Trim(Throw_Total_Footer(ColNumber))) = 0 Then Throw_Total_Footer(ColNumber) = 0
                    Throw_Total_Footer(ColNumber) = roundOff(Throw_Total_Footer(ColNumber) + (-1 * rs.Fields("altqty").Value), 2)
                    ColNumber = ColNumber + 1
                    ' Unlike the item-wise branch, a NULL unit is written as an explicit blank;
                    ' either way ColNumber advances once.
                    If IsDBNull(rs.Fields("altunit").Value) = False Then
                        RoWData(ColNumber) = rs.Fields("altunit").Value
                        ColNumber = ColNumber + 1
                    Else
                        RoWData(ColNumber) = ""
                        ColNumber = ColNumber + 1
                    End If
                End If
                If ReportFilters(5) = "Y" And ReportFilters(6) = "Y" Then
                    If rs.Fields("altqty").Value <> 0 Then
                        TmpAltAmt = rs.Fields("amt").Value / rs.Fields("altqty").Value
                    Else
                        TmpAltAmt = 0
                    End If
                    RoWData(ColNumber) = roundOff(TmpAltAmt, 2)
                    If Len(Trim(Throw_Total_Footer(ColNumber))) = 0 Then Throw_Total_Footer(ColNumber) = 0
                    Throw_Total_Footer(ColNumber) = roundOff(Throw_Total_Footer(ColNumber) + TmpAltAmt, 2)
                    ColNumber = ColNumber + 1
                End If
                If ReportFilters(7) = "Y" Then
                    RoWData(ColNumber) = roundOff(-1 * rs.Fields("subqty").Value, 2)
                    If Len(Trim(Throw_Total_Footer(ColNumber))) = 0 Then Throw_Total_Footer(ColNumber) = 0
                    Throw_Total_Footer(ColNumber) = roundOff(Throw_Total_Footer(ColNumber) + (-1 * rs.Fields("subqty").Value), 2)
                    ColNumber = ColNumber + 1
                    If IsDBNull(rs.Fields("subunit").Value) = False Then
                        RoWData(ColNumber) = rs.Fields("subunit").Value
                        ColNumber = ColNumber + 1
                    Else
                        RoWData(ColNumber) = ""
                        ColNumber = ColNumber + 1
                    End If

                End If
                If ReportFilters(5) = "Y" And ReportFilters(7) = "Y" Then
                    If rs.Fields("subqty").Value <> 0 Then
                        TmpSubAmt = rs.Fields("amt").Value / rs.Fields("subqty").Value
                    Else
                        TmpSubAmt = 0
                    End If
                    RoWData(ColNumber) = roundOff(TmpSubAmt, 2)
                    If Len(Trim(Throw_Total_Footer(ColNumber))) = 0 Then Throw_Total_Footer(ColNumber) = 0
                    Throw_Total_Footer(ColNumber) = roundOff(Throw_Total_Footer(ColNumber) + TmpSubAmt, 2)
                    ColNumber = ColNumber + 1
                End If
                RoWData(ColNumber) = roundOff(-1 * rs.Fields("amt").Value, 2)
                If Len(Trim(Throw_Total_Footer(ColNumber))) = 0 Then Throw_Total_Footer(ColNumber) = 0
                Throw_Total_Footer(ColNumber) = roundOff(Throw_Total_Footer(ColNumber) + (-1 * rs.Fields("amt").Value), 2)
                MastListitem = New ListViewItem(RoWData)
                ' The tag begins with the fixed code 5556 and a marker, then the item name and
                ' every filter value, separated by semicolons.
                MastListitem.Tag = 5556 & ";" & "SalesOneItemAllParties" & ";" & rs.Fields("itemname").Value & ";"
                For i = 0 To ReportFilters.Count - 1 'This Loop create Tag value for Grid Click value
                    MastListitem.Tag = MastListitem.Tag & ReportFilters(i) & ";"
                Next
                MastList.Items.Add(MastListitem)
                rs.MoveNext()
            End While

        End If
        ' Both layouts end here. The shared flags are left True, the same state the early return
        ' sets, and DoEvents lets the form repaint with the progress bar hidden.
        tmpentercnt = True
        reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Turns any value into text for a SQL string literal by doubling single quotes;
    ''' Convert.ToString gives an empty string for Nothing.
    ''' </summary>
    Private Shared Function SqlStringLiteralText(ByVal value As Object) As String
        Return Convert.ToString(value).Replace("'", "''")
    End Function

End Class
