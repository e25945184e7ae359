' Builds a quarterly item-wise sales list in a ListView from the tran2 table, with one row per
' item and unit pair. A first query finds every item and unit pair that has sale or return entries
' in the Shrawan to Asar range and that passes the item, MC and account filters. For each pair,
' four more queries, one per three-month range, sum quantities and amounts split by vchtype. Each
' row's quarter and total figures go into a shared string buffer, are added to the running footer
' totals in Throw_Total_Footer, and are then shown as a list item whose Tag carries the item name
' and the filters. The ReportFilters positions drive the labels, the columns and the SQL together,
' so all three must change together.
Imports ADODB
Partial Public Class SaleAnalysRepModule


    ''' <summary>
    ''' ReportReload and Throw_Total_Footer are passed by reference, so the caller sees the reload
    ''' mark and the footer sums built here. ReportFilters is read by position: 0 to 2 select items,
    ''' 3 to 5 accounts, 6 to 8 MC, 9 names the name column, 10 the unit, 11 whether amounts are
    ''' shown, and 12 the amount basis.
    ''' </summary>
    Sub loadSale_Analysis_ItemWise_Quaterly_Nepal(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim reportSrNo As Long

        ' When the refresh box is checked and the report has already been loaded once, nothing is
        ' rebuilt. The same flags that a finished run sets are set, and the method returns with
        ' the current list left as it is.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True : AppGlobals.reportAbort = True : PrgressBar.Visible = False
            Application.DoEvents() : Exit Sub
        End If
        ' Marks the report as loaded, so the guard above stops the next call that comes with
        ' refresh checked.
        ReportReload = True

        LableHading.Text = "Item Wise Sales (Quarterly)"
        MastList.Items.Clear() : MastList.Columns.Clear() : MastList.Refresh()

        FilterHeaders(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        ' Item selection is read from slots 0 to 2: the mode, the group name, and the item or
        ' category name. A mode not listed here sets no label text.
        If ReportFilters(0) = "ONE" Then Lbl_Header2.Text = "Item Name : " & ReportFilters(2)
        If ReportFilters(0) = "GROUP" Then Lbl_Header2.Text = "Item Group : " & ReportFilters(1)
        If ReportFilters(0) = "ALL" Then Lbl_Header2.Text = "Item : All Items "
        If ReportFilters(0) = "SELECTED" Then Lbl_Header2.Text = "Item : Selected"
        If ReportFilters(0) = "CATEGORY" Then Lbl_Header2.Text = "CAategory Name : " & ReportFilters(2)

        ' Account selection uses slots 3 to 5 in the same way as the item slots.
        If ReportFilters(3) = "ONE" Then Lbl_Header4.Text = "Account Name : " & ReportFilters(5)
        If ReportFilters(3) = "GROUP" Then Lbl_Header4.Text = "Account Group : " & ReportFilters(4)
        If ReportFilters(3) = "ALL" Then Lbl_Header4.Text = "Account : All Accounts "
        If ReportFilters(3) = "SELECTED" Then Lbl_Header4.Text = "Account : Selected"
        If ReportFilters(3) = "CATEGORY" Then Lbl_Header4.Text = "Account Category : " & ReportFilters(5)

        ' MC selection uses slots 6 to 8 and has no category mode.
        If ReportFilters(6) = "ONE" Then Lbl_Header3.Text = "MC Name : " & ReportFilters(8)
        If ReportFilters(6) = "GROUP" Then Lbl_Header3.Text = "MC Group : " & ReportFilters(7)
        If ReportFilters(6) = "ALL" Then Lbl_Header3.Text = "MC : All MCs "
        If ReportFilters(6) = "SELECTED" Then Lbl_Header3.Text = "MC : Selected"

        Lbl_Header5.Text = "Quaterly"

        ' Column order must match the Searchkey slots filled per row below: name, unit, then
        ' quantity and optional amount for each quarter, then the totals. Amount columns appear
        ' only when slot 11 is "Y".
        MastList.Columns.Add("Item Name", 330, HorizontalAlignment.Left)
        ' Every row below reads Munit and filters on MUCode, and the first query selects them only
        ' for these three values, so slot 10 must hold one of them.
        If ReportFilters(10) = "Main" Then MastList.Columns.Add("Main Unit", 90, HorizontalAlignment.Left)
        If ReportFilters(10) = "Alternate" Then MastList.Columns.Add(" Alt Unit", 90, HorizontalAlignment.Left)
        If ReportFilters(10) = "Sub" Then MastList.Columns.Add(" Sub Unit", 90, HorizontalAlignment.Left)

        MastList.Columns.Add("Q1 Qty.", 100, HorizontalAlignment.Right)
        If ReportFilters(11) = "Y" Then MastList.Columns.Add("Amt.", 100, HorizontalAlignment.Right)
        MastList.Columns.Add("Q2 Qty.", 100, HorizontalAlignment.Right)
        If ReportFilters(11) = "Y" Then MastList.Columns.Add("Amt.", 100, HorizontalAlignment.Right)
        MastList.Columns.Add("Q3 Qty.", 100, HorizontalAlignment.Right)
        If ReportFilters(11) = "Y" Then MastList.Columns.Add("Amt.", 100, HorizontalAlignment.Right)
        MastList.Columns.Add("Q4 Qty.", 100, HorizontalAlignment.Right)
        If ReportFilters(11) = "Y" Then MastList.Columns.Add("Amt.", 100, HorizontalAlignment.Right)
        MastList.Columns.Add("Total Qty", 120, HorizontalAlignment.Right)
        If ReportFilters(11) = "Y" Then MastList.Columns.Add("Total Amt", 70, HorizontalAlignment.Right)
        loadRptColumnSetup(MastList)

        Dim Cntr As Integer = 0
        MastList.View = View.Details : MastList.GridLines = True : MastList.FullRowSelect = True
        FieldNameSetup("SalesItemWiseStandardQuarterly", MastList)

        ' Holds one row's cell texts. There are 36 slots, and at most 12 are used (name, unit,
        ' five quantities and five amounts).
        Dim Searchkey(35) As String

        MastList.BeginUpdate()
        MastList.View = View.Details : MastList.GridLines = True : MastList.FullRowSelect = True

        Dim Itm As ListViewItem
        ' Per-item figures for the four quarters and their sums, reset at the start of each outer
        ' row.
        Dim Q1Qty As Double = 0, Q1Amt As Double = 0
        Dim Q2Qty As Double = 0, Q2Amt As Double = 0
        Dim Q3Qty As Double = 0, Q3Amt As Double = 0
        Dim Q4Qty As Double = 0, Q4Amt As Double = 0
        Dim QTotalQty As Double = 0, QTotalAmt As Double = 0

        ' Sums for the two vchtypes in the quarter being read, reset before each quarter query.
        Dim CSaleRtnQty As Double = 0
        Dim CSaleQty As Double = 0
        Dim CSaleRtnAmt As Double = 0
        Dim CSaleAmt As Double = 0

        ' Column summed as the amount: v151 by default, or v45 when slot 12 asks for the item
        ' basic amount.
        Dim tmpitemamt As String = "v151"
        If ReportFilters(12) = "Item Basic Amount" Then tmpitemamt = "v45"
        Dim tmpstr1 As String, tmpstr3 As String
        Dim WHERE_Cluse As String
        Dim Rs As Recordset
        Dim Rsu As Recordset
        Dim indx As Integer
        ' RangeCaption's result is placed into the SQL as a condition. This range spans all four
        ' quarter ranges used in the loop.
        WHERE_Cluse = RangeCaption("Shrawan", "Asar")
        tmpstr1 = "" : tmpstr3 = ""

        Rs = New Recordset
        Rsu = New Recordset
        ' The first query lists item and unit pairs. Iname is read from the master1 column named
        ' in slot 9, and the aliases MUCode and Munit are read again for each row.
        tmpstr1 = "select * from (select MasterCode1"
        tmpstr1 = tmpstr1 & " ,(select " & ReportFilters(9) & " from master1 where code=tran2.MasterCode1) as Iname"
        If ReportFilters(10) = "Main" Then tmpstr1 = tmpstr1 & ",v4 as MUCode,(select Name from master1 where code=tran2.v4) as Munit "
        If ReportFilters(10) = "Alternate" Then tmpstr1 = tmpstr1 & ",v7 as MUCode,(select Name from master1 where code=tran2.v7) as Munit "
        If ReportFilters(10) = "Sub" Then tmpstr1 = tmpstr1 & ",v10 as MUCode,(select Name from master1 where code=tran2.v10) as Munit "
        tmpstr1 = tmpstr1 & " from  tran2 where " & WHERE_Cluse & " "

        'vchtype 8 is removed because it is already updated in SBehavior vchtype so all SBehavior will be 8 in Trantype which should be excluded
        tmpstr1 = tmpstr1 & " and vchtype in (9,3) and trantype = 1 "

        ' Item filter on mastercode1. The numbers passed to MasterName2Code are 6 for items and
        ' 121 for item categories, and ALL adds no condition.
        If ReportFilters(0) = "ONE" Then
            tmpstr1 = tmpstr1 & " and mastercode1 =" & MasterData.MasterName2Code(ReportFilters(2), 6, 0) & " "
        ElseIf ReportFilters(0) = "GROUP" Then
            tmpstr1 = tmpstr1 & " and mastercode1 in (select code from master1 where mastertype=6 and parentgrp in (" & ShowItemGroupCode(ReportFilters(1)) & "-1)) "
        ElseIf ReportFilters(0) = "ALL" Then
            tmpstr1 = tmpstr1 & ""
        ElseIf ReportFilters(0) = "SELECTED" Then
            tmpstr1 = tmpstr1 & " and mastercode1 in (" & AppGlobals.TempSelectedItem & ") "
        ElseIf ReportFilters(0) = "CATEGORY" Then
            tmpstr1 = tmpstr1 & " and mastercode1 in (select mastercode from mastercategory where  catecode = " & MasterData.MasterName2Code(ReportFilters(2), 121, 0) & ")"
        End If

        ' MC filter on mastercode2, copied word for word into the quarter query below. The two
        ' copies must stay identical so that the listed pairs and their summed figures come from
        ' the same entries.
        If ReportFilters(6) = "ONE" Then
            tmpstr1 = tmpstr1 & " and mastercode2 =" & MasterData.MasterName2Code(ReportFilters(8), 11, 0) & " "
        ElseIf ReportFilters(6) = "GROUP" Then
            tmpstr1 = tmpstr1 & "  and mastercode2 in (select code from master1 where mastertype=" & 11 & " and parentgrp in (" & MCGroupCode(ReportFilters(7)) & "-1)) "
        ElseIf ReportFilters(6) = "ALL" Then
            tmpstr1 = tmpstr1 & ""
        ElseIf ReportFilters(6) = "SELECTED" Then
            tmpstr1 = tmpstr1 & "  and mastercode2 in (" & AppGlobals.TempSelectedMC & ") "
        End If

        ' Account filter on V80. There is no ALL branch, so ALL, like any unlisted value, adds no
        ' condition.
        If ReportFilters(3) = "ONE" Then
            tmpstr1 = tmpstr1 & " and V80 =" & MasterData.MasterName2Code(ReportFilters(5), 2, 0) & " "
        ElseIf ReportFilters(3) = "GROUP" Then
            tmpstr1 = tmpstr1 & " and   V80 in (select code from master1 where mastertype=2 and parentgrp in (" & ACGroupCode(ReportFilters(4), False) & " -1 )) "
        ElseIf ReportFilters(3) = "SELECTED" Then
            tmpstr1 = tmpstr1 & " and    V80 in (" & AppGlobals.TempSelectedAccount & ") "
        ElseIf ReportFilters(3) = "CATEGORY" Then
            tmpstr1 = tmpstr1 & " and    V80 in (select mastercode from mastercategory where catecode=" & MasterData.MasterName2Code(ReportFilters(5), 101, 0) & ") "
        End If
        ' Grouping by item and unit column gives an item sold in two units two rows. The outer
        ' select then orders them by Iname.
        tmpstr1 = tmpstr1 & " group by mastercode1"
        If ReportFilters(10) = "Main" Then tmpstr1 = tmpstr1 & ",v4"
        If ReportFilters(10) = "Alternate" Then tmpstr1 = tmpstr1 & ",v7"
        If ReportFilters(10) = "Sub" Then tmpstr1 = tmpstr1 & ",v10 "
        tmpstr1 = tmpstr1 & " ) as v order by Iname"

        Rs = QueryExecutor.RunSqlQueryReturn(tmpstr1, 1)

        reportSrNo = 1

        PrgressBar.Visible = True
        indx = 0

        ' The RecordCount check also keeps the progress division below from dividing by zero.
        If Rs.RecordCount > 0 Then
            Do While Not Rs.EOF
                ' Abort is checked once per item. Rows already added stay, and EndUpdate is called
                ' so the list redraws.
                If AppGlobals.reportAbort = True Then MastList.EndUpdate() : PrgressBar.Visible = False : Exit Sub
                ' The bar shows the share of items started; for example, the 3rd of 12 items gives
                ' (3 / 12) * 100 = 25.
                PrgressBar.Value = (reportSrNo / Rs.RecordCount) * 100 : reportSrNo = reportSrNo + 1
                Q1Qty = 0 : Q1Amt = 0 : Q2Qty = 0 : Q2Amt = 0 : Q3Qty = 0 : Q3Amt = 0 : Q4Qty = 0 : Q4Amt = 0
                QTotalQty = 0 : QTotalAmt = 0 : indx = 0 : CSaleRtnQty = 0 : CSaleQty = 0 : CSaleRtnAmt = 0 : CSaleAmt = 0

                ' The quarters are Shrawan–Aswin, Kartik–Paush, Magh–Chaitra and Baishakh–Asar.
                ' Each pass fills only the matching Q variables.
                For CodeCntr As Integer = 1 To 4
                    If CodeCntr = 1 Then tmpstr3 = RangeCaption("Shrawan", "Aswin")
                    If CodeCntr = 2 Then tmpstr3 = RangeCaption("Kartik", "Paush")
                    If CodeCntr = 3 Then tmpstr3 = RangeCaption("Magh", "Chaitra")
                    If CodeCntr = 4 Then tmpstr3 = RangeCaption("Baishakh", "Asar")

                    tmpstr1 = "Select mastercode1,vchtype"
                    tmpstr1 = tmpstr1 & " ,sum(v145) as MQty"
                    tmpstr1 = tmpstr1 & " ,sum(v146) as AQty"
                    tmpstr1 = tmpstr1 & " ,sum(v147) as SQty"

                    tmpstr1 = tmpstr1 & " ,sum(" & tmpitemamt & ") as Amt"

                    ' The item and unit are fixed from the current outer row, so the item filter
                    ' is not repeated. The MC and account filters are copied from the first query.
                    tmpstr1 = tmpstr1 & " From tran2 Where mastercode1 = " & Rs("mastercode1").Value & ""
                    tmpstr1 = tmpstr1 & " And " & tmpstr3 & ""

                    If ReportFilters(10) = "Main" Then tmpstr1 = tmpstr1 & " and v4 = " & Rs("MUCode").Value & ""
                    If ReportFilters(10) = "Alternate" Then tmpstr1 = tmpstr1 & " and v7 = " & Rs("MUCode").Value & ""
                    If ReportFilters(10) = "Sub" Then tmpstr1 = tmpstr1 & " and v10 = " & Rs("MUCode").Value & ""

                    If ReportFilters(6) = "ONE" Then
                        tmpstr1 = tmpstr1 & " and mastercode2 =" & MasterData.MasterName2Code(ReportFilters(8), 11, 0) & " "
                    ElseIf ReportFilters(6) = "GROUP" Then
                        tmpstr1 = tmpstr1 & "  and mastercode2 in (select code from master1 where mastertype=" & 11 & " and parentgrp in (" & MCGroupCode(ReportFilters(7)) & "-1)) "
                    ElseIf ReportFilters(6) = "ALL" Then
                        tmpstr1 = tmpstr1 & ""
                    ElseIf ReportFilters(6) = "SELECTED" Then
                        tmpstr1 = tmpstr1 & "  and mastercode2 in (" & AppGlobals.TempSelectedMC & ") "
                    End If

                    If ReportFilters(3) = "ONE" Then
                        tmpstr1 = tmpstr1 & " and V80 =" & MasterData.MasterName2Code(ReportFilters(5), 2, 0) & " "
                    ElseIf ReportFilters(3) = "GROUP" Then
                        tmpstr1 = tmpstr1 & " and   V80 in (select code from master1 where mastertype=2 and parentgrp in (" & ACGroupCode(ReportFilters(4), False) & " -1 )) "
                    ElseIf ReportFilters(3) = "SELECTED" Then
                        tmpstr1 = tmpstr1 & " and    V80 in (" & AppGlobals.TempSelectedAccount & ") "
                    ElseIf ReportFilters(3) = "CATEGORY" Then
                        tmpstr1 = tmpstr1 & " and    V80 in (select mastercode from mastercategory where catecode=" & MasterData.MasterName2Code(ReportFilters(5), 101, 0) & ") "
                    End If

                    tmpstr1 = tmpstr1 & " And vchtype in (9,3) and trantype = 1"
                    ' Grouping by vchtype gives at most one row per type, so the plain assignments
                    ' below need no running sum.
                    tmpstr1 = tmpstr1 & " group by  mastercode1, vchtype"

                    Rsu = QueryExecutor.RunSqlQueryReturn(tmpstr1, 1)
                    CSaleRtnQty = 0 : CSaleQty = 0 : CSaleRtnAmt = 0 : CSaleAmt = 0

                    If Rsu.RecordCount > 0 Then
                        Do While Not Rsu.EOF
                            ' The quantity column is picked by slot 10. A NULL sum leaves the
                            ' value at 0.
                            If Rsu("vchtype").Value = 9 Then ' It is SaleRtn
                                If ReportFilters(10) = "Main" And IsDBNull(Rsu("MQty").Value) = False Then CSaleRtnQty = Rsu("MQty").Value
                                If ReportFilters(10) = "Alternate" And IsDBNull(Rsu("AQty").Value) = False Then CSaleRtnQty = Rsu("AQty").Value
                                If ReportFilters(10) = "Sub" And IsDBNull(Rsu("SQty").Value) = False Then CSaleRtnQty = Rsu("SQty").Value
                                If IsDBNull(Rsu("Amt").Value) = False Then CSaleRtnAmt = Rsu("Amt").Value
                            Else
                                If ReportFilters(10) = "Main" And IsDBNull(Rsu("MQty").Value) = False Then CSaleQty = Rsu("MQty").Value
                                If ReportFilters(10) = "Alternate" And IsDBNull(Rsu("AQty").Value) = False Then CSaleQty = Rsu("AQty").Value
                                If ReportFilters(10) = "Sub" And IsDBNull(Rsu("SQty").Value) = False Then CSaleQty = Rsu("SQty").Value
                                If IsDBNull(Rsu("Amt").Value) = False Then CSaleAmt = Rsu("Amt").Value
                            End If
                            Rsu.MoveNext()
                        Loop
                    End If
                    ' Quantity adds both types, and amount subtracts the sale sum from the return
                    ' sum. For example, return 2 and sale -10 give Q1Qty -8, which is shown as 8
                    ' after the sign flip below. Return amount 50 and sale amount 500 give Q1Amt
                    ' -450, which is not flipped.
                    If CodeCntr = 1 Then Q1Qty = CSaleRtnQty + CSaleQty : Q1Amt = CSaleRtnAmt - CSaleAmt
                    If CodeCntr = 2 Then Q2Qty = CSaleRtnQty + CSaleQty : Q2Amt = CSaleRtnAmt - CSaleAmt
                    If CodeCntr = 3 Then Q3Qty = CSaleRtnQty + CSaleQty : Q3Amt = CSaleRtnAmt - CSaleAmt
                    If CodeCntr = 4 Then Q4Qty = CSaleRtnQty + CSaleQty : Q4Amt = CSaleRtnAmt - CSaleAmt
                Next
                ' Totals are taken before the quarter quantities are flipped. QTotalQty is flipped
                ' once later, so it equals the sum of the shown quarter quantities.
                QTotalQty = Q1Qty + Q2Qty + Q3Qty + Q4Qty
                QTotalAmt = Q1Amt + Q2Amt + Q3Amt + Q4Amt

                ' Clears slots 0 to 34, so rows without amount columns carry no text from the
                ' previous item.
                For IntCntr As Integer = 0 To 34 : Searchkey(IntCntr) = "" : Next
                indx = 0
                If IsDBNull(Rs("Iname").Value) = False Then Searchkey(indx) = Rs("Iname").Value

                indx = indx + 1
                If IsDBNull(Rs("Munit").Value) = False Then Searchkey(indx) = Rs("Munit").Value

                indx = indx + 1
                Q1Qty = Q1Qty * -1
                Searchkey(indx) = Roundit(Q1Qty, 2)
                ' Footer slots share indices with Searchkey, and slots 0 and 1 are never touched
                ' here. A blank slot is seeded with 0 before the row value is added, and sums grow
                ' across all rows because the array is passed by reference.
                If Len(Trim(Throw_Total_Footer(indx))) = 0 Then Throw_Total_Footer(indx) = 0
                Throw_Total_Footer(indx) = Roundit(Throw_Total_Footer(indx) + Q1Qty, 2)
                indx = indx + 1
                ' indx moves past an amount slot only when that column exists. With amounts, the
                ' slots are Q1 2–3, Q2 4–5, Q3 6–7, Q4 8–9 and totals 10–11. Without amounts, they
                ' are 2 to 6.
                If ReportFilters(11) = "Y" Then
                    Searchkey(indx) = Roundit(Q1Amt, 2)
                    If Len(Trim(Throw_Total_Footer(indx))) = 0 Then Throw_Total_Footer(indx) = 0
                    Throw_Total_Footer(indx) = Roundit(Throw_Total_Footer(indx) + Q1Amt, 2)
                    indx = indx + 1
                End If

                Q2Qty = Q2Qty * -1
                Searchkey(indx) = Roundit(Q2Qty, 2)
                If Len(Trim(Throw_Total_Footer(indx))) = 0 Then Throw_Total_Footer(indx) = 0
                Throw_Total_Footer(indx) = Roundit(Throw_Total_Footer(indx) + Q2Qty, 2)
                indx = indx + 1
                If ReportFilters(11) = "Y" Then
                    Searchkey(indx) = Roundit(Q2Amt, 2)
                    If Len(Trim(Throw_Total_Footer(indx))) = 0 Then Throw_Total_Footer(indx) = 0
                    Throw_Total_Footer(indx) = Roundit(Throw_Total_Footer(indx) + Q2Amt, 2)
                    indx = indx + 1
                End If

                Q3Qty = Q3Qty * -1
                Searchkey(indx) = Roundit(Q3Qty, 2)
                If Len(Trim(Throw_Total_Footer(indx))) = 0 Then Throw_Total_Footer(indx) = 0
                Throw_Total_Footer(indx) = Roundit(Throw_Total_Footer(indx) + Q3Qty, 2)
                indx = indx + 1
                If ReportFilters(11) = "Y" Then
                    Searchkey(indx) = Roundit(Q3Amt, 2)
                    If Len(Trim(Throw_Total_Footer(indx))) = 0 Then Throw_Total_Footer(indx) = 0
                    Throw_Total_Footer(indx) = Roundit(Throw_Total_Footer(indx) + Q3Amt, 2)
                    indx = indx + 1
                End If

                Q4Qty = Q4Qty * -1
                Searchkey(indx) = Roundit(Q4Qty, 2)
                If Len(Trim(Throw_Total_Footer(indx))) = 0 Then Throw_Total_Footer(indx) = 0
                Throw_Total_Footer(indx) = Roundit(Throw_Total_Footer(indx) + Q4Qty, 2)
                indx = indx + 1
                If ReportFilters(11) = "Y" Then
                    Searchkey(indx) = Roundit(Q4Amt, 2)
                    If Len(Trim(Throw_Total_Footer(indx))) = 0 Then Throw_Total_Footer(indx) = 0
                    Throw_Total_Footer(indx) = Roundit(Throw_Total_Footer(indx) + Q4Amt, 2)
                    indx = indx + 1
                End If

                QTotalQty = QTotalQty * -1
                Searchkey(indx) = Roundit(QTotalQty, 2)
                If Len(Trim(Throw_Total_Footer(indx))) = 0 Then Throw_Total_Footer(indx) = 0
                Throw_Total_Footer(indx) = Roundit(Throw_Total_Footer(indx) + QTotalQty, 2)
                indx = indx + 1
                ' The total amount fills the last slot, so indx is not advanced after it.
                If ReportFilters(11) = "Y" Then
                    Searchkey(indx) = Roundit(QTotalAmt, 2)
                    If Len(Trim(Throw_Total_Footer(indx))) = 0 Then Throw_Total_Footer(indx) = 0
                    Throw_Total_Footer(indx) = Roundit(Throw_Total_Footer(indx) + QTotalAmt, 2)
                End If

                ManualAddItemsToListNewMod(MastList, Searchkey, 0, 1, 1, 1, Rs("mastercode1").Value)
                Itm = New ListViewItem(Searchkey)

                ' The Tag is "itemSaleTrans;" followed by the item name and ";", then each filter
                ' from slot 3 to the end, each followed by ";". The item filters in slots 0 to 2
                ' are replaced by this row's own item.
                Itm.Tag = "itemSaleTrans" & ";" & MasterData.MasterCode2Name(Rs("mastercode1").Value) & ";"
                For Tagindex As Integer = 3 To ReportFilters.Count - 1 : Itm.Tag = Itm.Tag & ReportFilters(Tagindex) & ";" : Next
                MastList.Items.Add(Itm)

                Rs.MoveNext()
            Loop
        End If
        ' Pairs with BeginUpdate above so the list repaints once after all rows are added.
        MastList.EndUpdate()

        ' Sets the same flags as the early return at the top, so a later refreshed call is still
        ' stopped by that guard.
        AppGlobals.tmpentercnt = True : AppGlobals.reportAbort = True : PrgressBar.Visible = False
        Application.DoEvents()
    End Sub

End Class
