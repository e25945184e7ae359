' Builds a party-wise, item-wise sale analysis into a ListView. It picks columns from
' ReportFilters flags, writes filter captions into the header labels, runs ADODB queries over
' tran1, tran2 and master1, and adds rows with running column totals kept in Throw_Total_Footer.
' With ReportFilters(14) = "Summarized", a single query grouped per item and main unit feeds the
' list. Otherwise parties are fetched first, and a second query per party adds that party's items
' under a banner row. Each data row's Tag holds a semicolon-separated drill-down string, and
' RateFromQty_PartyItemWise turns a summed amount and quantity into the per-unit figure shown in
' the three price columns.
Partial Public Class SaleAnalysRepModule
    ''' <summary>
    ''' All parameters are ByRef, so ReportReload and the Throw_Total_Footer entries are written
    ''' back to the caller. ReportFilters entries read here: 0, 1 and 2 are party mode, group and
    ''' name; 3, 4 and 5 are item mode, group and name or category; 6, 7 and 8 are MC mode, group
    ''' and name; 9 and 10 are the from and to dates; 11, 12 and 13 are "Y" flags for the price, alt
    ''' and sub columns; 14 chooses "Summarized"; 15 chooses the amount basis.
    ''' </summary>
    Public Sub loadPartyWise_ItemWise_21062024(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim srno As Long
        ' When RefreshReport is checked, only a call made while ReportReload is False builds the
        ' report; a later call sets the same globals the normal end sets and returns. With
        ' RefreshReport unchecked, every call rebuilds, and ReportReload is set to True.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            Exit Sub
        Else
            ReportReload = True
        End If
        LableHading.Text = " Party Wise - Item Wise Sale Analysis"
        ' Rows and columns are both cleared before columns are added, so a repeated run does not
        ' stack a second set of columns.
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()
        pub_reportheaders(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        ' The column order must match the order in which the loops fill row(k1): Item Name 0, Qty
        ' 1, Unit 2, then the optional columns in this same sequence. With flags 11, 12 and 13 all
        ' "Y" there are 11 columns (3+1+2+1+2+1+1), and Amount sits at index 10.
        MastList.Columns.Add("Item Name", 330, HorizontalAlignment.Left)
        MastList.Columns.Add("Qty", 100, HorizontalAlignment.Right)
        MastList.Columns.Add("Unit", 60, HorizontalAlignment.Left)
        ' Price, Alt Price, Sub Price and Amount all depend on ReportFilters(11); Alt Price also
        ' needs flag 12, and Sub Price also needs flag 13.
        If ReportFilters(11) = "Y" Then MastList.Columns.Add("Price", 100, HorizontalAlignment.Right)
        If ReportFilters(12) = "Y" Then
            MastList.Columns.Add("Alt Qty", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Alt Unit", 60, HorizontalAlignment.Left)
        End If
        If ReportFilters(11) = "Y" And ReportFilters(12) = "Y" Then MastList.Columns.Add("Alt Price", 100, HorizontalAlignment.Right)
        If ReportFilters(13) = "Y" Then
            MastList.Columns.Add("Sub Qty", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Sub Unit", 60, HorizontalAlignment.Left)
        End If
        If ReportFilters(13) = "Y" And ReportFilters(11) = "Y" Then MastList.Columns.Add("Sub Price", 100, HorizontalAlignment.Right)
        If ReportFilters(11) = "Y" Then MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        pub_applylistviewsetting("SalesPartyWiseItemWise", MastList)
        ' Indices 0 to 10 give one slot per possible column. The ListViewItem constructor copies
        ' these texts into its own subitems, so reusing row for the next item leaves rows already
        ' added unchanged.
        Dim row(10) As String
        pub_reportheaders(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        Dim lvt As ListViewItem
        Dim k1 As Integer = 0
        Dim tmpsql As String
        Dim groupfiltr As String
        Dim tmpSNO As Long
        Dim Amt As Double = 0
        ' These captions only describe the filters; the queries below apply the same ReportFilters
        ' entries separately.
        If ReportFilters(0) = "ONE" Then
            Lbl_Header2.Text = "Party Name : " & ReportFilters(2)
        ElseIf ReportFilters(0) = "ALL" Then
            Lbl_Header2.Text = "Party Name : All "
        ElseIf ReportFilters(0) = "GROUP" Then
            Lbl_Header2.Text = "Party Group- " & ReportFilters(1)
        ElseIf ReportFilters(0) = "SELECTED" Then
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
        If ReportFilters(3) = "ONE" Then
            Lbl_Header4.Text = "Item Name : " & ReportFilters(5)
        ElseIf ReportFilters(3) = "ALL" Then
            Lbl_Header4.Text = "Item Name : All "
        ElseIf ReportFilters(3) = "GROUP" Then
            Lbl_Header4.Text = "Item Group- " & ReportFilters(4)
        ElseIf ReportFilters(3) = "SELECTED" Then
            Lbl_Header4.Text = "Item Name : Selected "
        ElseIf ReportFilters(3) = "CATEGORY" Then
            Lbl_Header4.Text = "Item Category : " & ReportFilters(5)
        End If
        ' ReportFilters(9) and (10) are parsed with CDate. Under CompanyDateType_BS the captions
        ' go through pub_DateConvert_AD2BS; otherwise they use the dd-MM-yyyy pattern.
        If AppGlobals.Comp_CompanyDateType = CompanyDateType_BS Then
            Lbl_Header5.Text = "From : " & pub_DateConvert_AD2BS(CDate(ReportFilters(9))) & " To : " & pub_DateConvert_AD2BS(CDate(ReportFilters(10)))
        Else
            Lbl_Header5.Text = "From : " & Format(CDate(ReportFilters(9)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(10)), "dd-MM-yyyy")
        End If
        If ReportFilters(14) = "Summarized" Then
            ' Sums per item: v145 as qty, v146 as alt qty, v147 as sub qty, and v11 and v151 as
            ' the two amount bases. The name columns come from master1: the item by mastercode1,
            ' the main unit by tran2.v4, and the alt and sub units through the item's own v4 and
            ' v8.
            tmpsql = " select  sum(v145) as qty ,sum(v146) as altqty , sum(v147) as subqty , mastercode1 , sum(v11) as amt,sum(v151) as amt1 , sum(v6) as altprice , sum(v9) as subprice"
            tmpsql = tmpsql & "  , (select name from master1 where code=tran2.mastercode1) as itemname "
            tmpsql = tmpsql & "  ,  (select name from master1 where code=tran2.v4) as mainunit "
            tmpsql = tmpsql & "  , (select name from master1 where code in  (select v4 from master1 where code=tran2.mastercode1)) as altunit "
            tmpsql = tmpsql & "  , (select name from master1 where code in  (select v8 from master1 where code=tran2.mastercode1)) as subunit "
            ' Only tran2 rows with vchtype 9 or 3 and trantype 1 are counted. The party filters
            ' then restrict by the voucher's tran1.v1, and ALL adds no party clause.
            tmpsql = tmpsql & "   from tran2 where vchtype in(9,3) and trantype=1  "
            If ReportFilters(0) = "ONE" Then
                ' Single quotes in the name are doubled inside the SQL literal. A party matches on
                ' either name or alias among master1 rows of mastertype 2.
                tmpsql = tmpsql & " and  vchcode in (select vchcode  from tran1 where v1 in (select code from master1 where mastertype=2 and  (name='" & Replace(CStr(ReportFilters(2)), "'", "''") & "' or alias='" & Replace(CStr(ReportFilters(2)), "'", "''") & "')) and vchtype=9  )   "
            ElseIf ReportFilters(0) = "GROUP" Then
                tmpsql = tmpsql & " and  vchcode in (select vchcode  from tran1 where v1 in (select code from master1 where mastertype=2 and parentgrp in (" & GetGodown_GroupCode(ReportFilters(1), False) & "-1)))   "
            ElseIf ReportFilters(0) = "SELECTED" Then
                ' AppGlobals.TempSelectedAccount is placed as-is inside the IN list, so it must
                ' already hold a comma-separated code list; TempSelectedItem and TempSelectedMC
                ' below follow the same rule.
                tmpsql = tmpsql & " and  vchcode in (select vchcode  from tran1 where v1 in (" & AppGlobals.TempSelectedAccount & "))   "
            End If
            If ReportFilters(3) = "ONE" Then
                tmpsql = tmpsql & " and mastercode1 in (select code from master1 where  mastertype=6  and (name='" & Replace(CStr(ReportFilters(5)), "'", "''") & "' or alias='" & Replace(CStr(ReportFilters(5)), "'", "''") & "') )  "
            ElseIf ReportFilters(3) = "GROUP" Then
                tmpsql = tmpsql & " and mastercode1 in (select code from master1 where mastertype=6 and parentgrp in (" & GetItem_GroupCode(ReportFilters(4)) & "-1))  "
            ElseIf ReportFilters(3) = "SELECTED" Then
                tmpsql = tmpsql & " and mastercode1 in (" & AppGlobals.TempSelectedItem & ")  "
            ElseIf ReportFilters(3) = "CATEGORY" Then
                ' CATEGORY turns ReportFilters(5) into a code with MasterData.MasterName2Code(…,
                ' 121, 0) and keeps the items that mastercategory lists under that code.
                tmpsql = tmpsql & " and mastercode1 in (select mastercode from mastercategory where  catecode = " & MasterData.MasterName2Code(ReportFilters(5), 121, 0) & "" & ")  "
            End If
            If ReportFilters(6) = "ONE" Then
                tmpsql = tmpsql & " and  mastercode2 in (select code from master1 where  mastertype=11  and (name='" & Replace(CStr(ReportFilters(8)), "'", "''") & "' or alias='" & Replace(CStr(ReportFilters(8)), "'", "''") & "') )   "
            ElseIf ReportFilters(6) = "GROUP" Then
                tmpsql = tmpsql & " and mastercode2 in (select code from master1 where mastertype=11 and parentgrp in (" & GetMC_GroupCode(ReportFilters(7)) & "-1))    "
            ElseIf ReportFilters(6) = "SELECTED" Then
                tmpsql = tmpsql & " and  mastercode2 in (" & AppGlobals.TempSelectedMC & ")    "
            End If
            ' Both ends of the date range are inclusive, each rendered for SQL by pub_CDateFromat.
            tmpsql = tmpsql & " and dated >= " & _
                pub_CDateFromat(CDate(ReportFilters(9)), 0, False) & "  and dated <= " & _
                pub_CDateFromat(CDate(ReportFilters(10)), 0, False) & " "
            ' Grouping by mastercode1 and v4 yields one row per item and main unit, so an item
            ' sold under two main units appears on two rows.
            tmpsql = tmpsql & "  group by mastercode1 ,v4"
            Dim rsetsub As New ADODB.Recordset
            rsetsub = QueryExecutor.RunSqlQueryReturn(tmpsql, 1)
            Dim TMPcode1 As String = ""
            srno = 1
            Do While rsetsub.EOF = False
                ' The loop stops as soon as AppGlobals.reportAbort is True, so the caller must
                ' have cleared it before the run. This early exit skips the closing block, leaving
                ' the progress bar visible and tmpentercnt unchanged.
                If AppGlobals.reportAbort = True Then
                    Exit Sub
                End If
                ' srno starts at 1, so with 4 records the bar shows 25, 50, 75 and 100.
                PrgressBar.Value = (srno / rsetsub.RecordCount) * 100
                srno = srno + 1
                row(0) = "" : row(1) = "" : row(2) = "" : row(3) = ""
                row(4) = "" : row(5) = "" : row(6) = "" : row(7) = ""
                row(8) = "" : row(9) = "" : row(10) = ""
                Amt = 0
                ' Amt comes from amt (v11) or amt1 (v151), as ReportFilters(15) chooses. Any other
                ' value leaves it 0, so the rate columns and Amount show 0.00.
                If ReportFilters(15) = "Item Basic Amount" Then
                    Amt = rsetsub.Fields("amt").Value
                ElseIf ReportFilters(15) = "Item Cost Amount" Then
                    Amt = rsetsub.Fields("amt1").Value
                End If
                If IsDBNull(rsetsub.Fields("itemname").Value) = False Then
                    row(0) = rsetsub.Fields("itemname").Value
                End If
                If IsDBNull(rsetsub.Fields("qty").Value) = False Then
                    ' Quantities are shown with their sign flipped: a summed v145 of -12 shows
                    ' 12.00. Throw_Total_Footer(1) keeps the Qty total as a formatted string, and
                    ' a blank entry is first set to 0 so the addition starts from zero.
                    row(1) = NumberToWords.FormatNumber((rsetsub.Fields("qty").Value * -1), 2)
                    If Len(Trim(Throw_Total_Footer(1))) = 0 Then Throw_Total_Footer(1) = 0
                    Throw_Total_Footer(1) = NumberToWords.FormatNumber(Throw_Total_Footer(1) + CDbl(rsetsub.Fields("qty").Value * -1), 2)
                End If
                If IsDBNull(rsetsub.Fields("mainunit").Value) = False Then
                    row(2) = rsetsub.Fields("mainunit").Value
                End If
                ' k1 is the next free column. Each optional block advances it by as many columns
                ' as its header block added, which keeps the row slots and Throw_Total_Footer
                ' slots aligned with the columns.
                k1 = 3
                If ReportFilters(11) = "Y" Then
                    ' Rate = Amt / flipped qty, kept with its decimals. A null or zero quantity
                    ' gives 0. For example, 1500 / 12 shows 125.00.
                    Dim tmpval As Double = RateFromQty_PartyItemWise(Amt, rsetsub.Fields("qty").Value)
                    row(k1) = NumberToWords.FormatNumber(tmpval, 2)
                    If Len(Trim(Throw_Total_Footer(k1))) = 0 Then Throw_Total_Footer(k1) = 0
                    ' The Price footer adds up per-row rates rather than dividing the totals: rows
                    ' priced 125 and 225 give 350.00.
                    Throw_Total_Footer(k1) = NumberToWords.FormatNumber(Throw_Total_Footer(k1) + tmpval, 2)
                    k1 = k1 + 1
                End If
                If ReportFilters(12) = "Y" Then
                    ' When altqty is null the slot stays blank, but k1 still advances, so the
                    ' later columns keep their places.
                    If IsDBNull(rsetsub.Fields("altqty").Value) = False Then
                        row(k1) = NumberToWords.FormatNumber((rsetsub.Fields("altqty").Value * -1), 2)
                        If Len(Trim(Throw_Total_Footer(k1))) = 0 Then Throw_Total_Footer(k1) = 0
                        Throw_Total_Footer(k1) = NumberToWords.FormatNumber(Throw_Total_Footer(k1) + CDbl(rsetsub.Fields("altqty").Value * -1), 2)
                    End If
                    k1 = k1 + 1
                    If IsDBNull(rsetsub.Fields("altunit").Value) = False Then
                        row(k1) = rsetsub.Fields("altunit").Value
                    End If
                    k1 = k1 + 1
                End If
                If ReportFilters(11) = "Y" And ReportFilters(12) = "Y" Then
                    ' Alt Price divides the same Amt by the alt quantity: Amt 1200 with altqty -2
                    ' gives 600.00.
                    Dim tmpval As Double = RateFromQty_PartyItemWise(Amt, rsetsub.Fields("altqty").Value)
                    row(k1) = NumberToWords.FormatNumber(tmpval, 2)
                    If Len(Trim(Throw_Total_Footer(k1))) = 0 Then Throw_Total_Footer(k1) = 0
                    Throw_Total_Footer(k1) = NumberToWords.FormatNumber(Throw_Total_Footer(k1) + tmpval, 2)
                    k1 = k1 + 1
                End If
                If ReportFilters(13) = "Y" Then
                    ' As with the alt block, a null subqty leaves its slot blank while k1 still
                    ' moves past both sub columns.
                    If IsDBNull(rsetsub.Fields("subqty").Value) = False Then
                        row(k1) = NumberToWords.FormatNumber((rsetsub.Fields("subqty").Value * -1), 2)
                        If Len(Trim(Throw_Total_Footer(k1))) = 0 Then Throw_Total_Footer(k1) = 0
                        Throw_Total_Footer(k1) = NumberToWords.FormatNumber(Throw_Total_Footer(k1) + CDbl(rsetsub.Fields("subqty").Value * -1), 2)
                    End If
                    k1 = k1 + 1
                    If IsDBNull(rsetsub.Fields("subunit").Value) = False Then
                        row(k1) = rsetsub.Fields("subunit").Value
                    End If
                    k1 = k1 + 1
                End If
                If ReportFilters(13) = "Y" And ReportFilters(11) = "Y" Then
                    ' Sub Price divides Amt by the sub quantity: Amt 1200 with subqty -48 gives
                    ' 25.00.
                    Dim tmpval As Double = RateFromQty_PartyItemWise(Amt, rsetsub.Fields("subqty").Value)
                    row(k1) = NumberToWords.FormatNumber(tmpval, 2)
                    If Len(Trim(Throw_Total_Footer(k1))) = 0 Then Throw_Total_Footer(k1) = 0
                    Throw_Total_Footer(k1) = NumberToWords.FormatNumber(Throw_Total_Footer(k1) + tmpval, 2)
                    k1 = k1 + 1
                End If
                ' Amt is a Double, so IsDBNull(Amt) is False. This block therefore runs for every
                ' row, writing Amt at the current k1 and adding it to that footer slot.
                If IsDBNull(Amt) = False Then
                    row(k1) = NumberToWords.FormatNumber(Amt, 2)
                    If Len(Trim(Throw_Total_Footer(k1))) = 0 Then Throw_Total_Footer(k1) = 0
                    Throw_Total_Footer(k1) = NumberToWords.FormatNumber(Throw_Total_Footer(k1) + Amt, 2)
                End If
                lvt = New ListViewItem(row)
                ' The first token of the Tag names the drill-down report. For a single party, the
                ' Tag then holds the party name, the item name and ReportFilters(6) onward,
                ' skipping entries 1, 2, 4 and 5. With 16 filters that makes 13 tokens, each
                ' ending in ';'.
                If ReportFilters(0) = "ONE" Then
                    lvt.Tag = "OnePartyOneItem" & ";"
                    For j As Integer = 0 To ReportFilters.Count - 1
                        If j = 0 Then
                            lvt.Tag = lvt.Tag & ReportFilters(2) & ";"
                        ElseIf j = 3 Then
                            lvt.Tag = lvt.Tag & rsetsub.Fields("itemname").Value & ";"
                        ElseIf j > 5 Then
                            lvt.Tag = lvt.Tag & ReportFilters(j) & ";"
                        End If
                    Next
                ElseIf ReportFilters(0) = "ALL" Then
                    ' For ALL parties, the Tag carries the item name, then "N" and a blank MC
                    ' name, or "Y" and ReportFilters(8) when one MC was chosen. Then come the
                    ' dates, fixed texts and flags in the order 12, 13, 11, 15.
                    If ReportFilters(6) <> "ONE" Then
                        lvt.Tag = "SalesOneItemAllParties" & ";" & rsetsub.Fields("itemname").Value & ";" & "N" & ";" & "" & ";" & ReportFilters(9) & ";" & _
                                    ReportFilters(10) & ";" & "Nett Sale" & ";" & "Name" & ";" & "Y" & ";" & "Y" & ";" & "Y" & ";" & "Y" & ";" & "Y" & ";" & ReportFilters(12) & ";" & ReportFilters(13) & ";" & ReportFilters(11) & ";" & ReportFilters(15) & ";"
                    Else
                        lvt.Tag = "SalesOneItemAllParties" & ";" & rsetsub.Fields("itemname").Value & ";" & "Y" & ";" & ReportFilters(8) & ";" & ReportFilters(9) & ";" & _
                                    ReportFilters(10) & ";" & "Nett Sale" & ";" & "Name" & ";" & "Y" & ";" & "Y" & ";" & "Y" & ";" & "Y" & ";" & "Y" & ";" & ReportFilters(12) & ";" & ReportFilters(13) & ";" & ReportFilters(11) & ";" & ReportFilters(15) & ";"
                    End If
                ElseIf ReportFilters(0) = "GROUP" Then
                    ' For a party group, the group name from ReportFilters(1) takes the party
                    ' slot. A SELECTED party filter matches none of these branches, so its rows
                    ' keep no Tag.
                    lvt.Tag = "SalesOneItemGroupofParties" & ";"
                    For j As Integer = 0 To ReportFilters.Count - 1
                        If j = 0 Then
                            lvt.Tag = lvt.Tag & ReportFilters(1) & ";"
                        ElseIf j = 3 Then
                            lvt.Tag = lvt.Tag & rsetsub.Fields("itemname").Value & ";"
                        ElseIf j > 5 Then
                            lvt.Tag = lvt.Tag & ReportFilters(j) & ";"
                        End If
                    Next
                End If
                MastList.Items.Add(lvt)
                rsetsub.MoveNext()
            Loop
        Else
            ' Parties come from tran1 vouchers of vchtype 9, leaving out any vchcode that also has
            ' a tran1 row with adjrectype 25 or 8 and vchtype 2 or 9. Grouping by v1 gives one row
            ' per party, together with its master1 name.
            groupfiltr = ""
            If ReportFilters(0) = "ALL" Then
                groupfiltr = " select v1,(select name from master1 where code = tran1.v1) as name from tran1 where vchtype=9  and vchcode not in(select vchcode from tran1 as t where t.adjrectype in(25,8) and t.vchtype in(2,9)) group by v1 "
            ElseIf ReportFilters(0) = "ONE" Then
                groupfiltr = " select v1,(select name from master1 where code = tran1.v1) as name     "
                groupfiltr = groupfiltr & " from tran1 "
                groupfiltr = groupfiltr & " where vchtype=9  and vchcode not in(select vchcode from tran1 as t where t.adjrectype in(25,8) and t.vchtype in(2,9)) and v1 in (select code from master1 where mastertype=2 and (name='" & Replace(CStr(ReportFilters(2)), "'", "''") & "' or alias='" & Replace(CStr(ReportFilters(2)), "'", "''") & "' )) "
                groupfiltr = groupfiltr & " group by v1 "
            ElseIf ReportFilters(0) = "GROUP" Then
                groupfiltr = " select v1,(select name from master1 where code = tran1.v1) as name     "
                groupfiltr = groupfiltr & " from tran1 "
                groupfiltr = groupfiltr & " where vchtype=9  and vchcode not in(select vchcode from tran1 as t where t.adjrectype in(25,8) and t.vchtype in(2,9)) and v1 in (select code from master1 where mastertype=2 and parentgrp in (" & GetGodown_GroupCode(ReportFilters(1), False) & "-1)) "
                groupfiltr = groupfiltr & " group by v1 "
            ElseIf ReportFilters(0) = "SELECTED" Then
                groupfiltr = " select v1,(select name from master1 where code = tran1.v1) as name     "
                groupfiltr = groupfiltr & " from tran1 "
                groupfiltr = groupfiltr & " where vchtype=9  and vchcode not in(select vchcode from tran1 as t where t.adjrectype in(25,8) and t.vchtype in(2,9)) and v1 in (" & AppGlobals.TempSelectedAccount & ") "
                groupfiltr = groupfiltr & " group by v1 "
            End If
            Dim rset As New ADODB.Recordset
            rset = QueryExecutor.RunSqlQueryReturn(groupfiltr, 1)
            ' tmpSNO holds the previous party code and starts at a large value, so the first code
            ' compares unequal. Because v1 is grouped, consecutive codes differ, and each party
            ' gets its banner row.
            Dim TMPcode As String = "" : tmpSNO = 1000000000000000
            srno = 1
            Do While rset.EOF = False
                If AppGlobals.reportAbort = True Then
                    Exit Sub
                End If
                PrgressBar.Value = (srno / rset.RecordCount) * 100
                srno = srno + 1
                row(0) = "" : row(1) = "" : row(2) = "" : row(3) = ""
                row(4) = "" : row(5) = "" : row(6) = "" : row(7) = ""
                row(8) = "" : row(9) = "" : row(10) = ""
                If tmpSNO <> rset.Fields("v1").Value Then
                    ' The banner row has text only in column 0 and carries no Tag.
                    row(0) = "*******  " & rset.Fields("name").Value & "  *******  "
                End If
                tmpSNO = rset.Fields("v1").Value
                lvt = New ListViewItem(row)
                MastList.Items.Add(lvt)
                Dim rset5 As New ADODB.Recordset
                ' Runs once per party, with that party's v1 placed directly in the IN clause. It
                ' is followed by the same item, MC and date clauses as the summarized branch,
                ' again grouped per item and main unit.
                tmpsql = " select  sum(v145) as qty ,sum(v146) as altqty , sum(v147) as subqty , sum (v2) as price  ,mastercode1 , sum(v11) as amt,sum(v151) as amt1 , sum(v6) as altprice , sum(v9) as subprice"
                tmpsql = tmpsql & "  , (select name from master1 where code=tran2.mastercode1) as itemname "
                tmpsql = tmpsql & "  ,  (select name from master1 where code=tran2.v4) as mainunit "
                tmpsql = tmpsql & "  , (select name from master1 where code in  (select v4 from master1 where code=tran2.mastercode1)) as altunit "
                tmpsql = tmpsql & "  , (select name from master1 where code in  (select v8 from master1 where code=tran2.mastercode1)) as subunit "
                tmpsql = tmpsql & "   from tran2 where "
                tmpsql = tmpsql & "   vchcode in (select vchcode  from tran1 where v1 in (" & rset.Fields("v1").Value & ")) and vchtype in(9,3) and trantype=1   "
                If ReportFilters(3) = "ONE" Then
                    tmpsql = tmpsql & " and  mastercode1 in (select code from master1 where  mastertype=6  and (name='" & Replace(CStr(ReportFilters(5)), "'", "''") & "' or alias='" & Replace(CStr(ReportFilters(5)), "'", "''") & "') )  "
                ElseIf ReportFilters(3) = "GROUP" Then
                    tmpsql = tmpsql & " and mastercode1 in (select code from master1 where mastertype=6 and parentgrp in (" & GetItem_GroupCode(ReportFilters(4)) & "-1))  "
                ElseIf ReportFilters(3) = "SELECTED" Then
                    tmpsql = tmpsql & " and mastercode1 in (" & AppGlobals.TempSelectedItem & ")  "
                ElseIf ReportFilters(3) = "CATEGORY" Then
                    tmpsql = tmpsql & " and mastercode1 in (select mastercode from mastercategory where  catecode = " & MasterData.MasterName2Code(ReportFilters(5), 121, 0) & "" & ")  "
                End If
                If ReportFilters(6) = "ONE" Then
                    tmpsql = tmpsql & "  and mastercode2 in (select code from master1 where  mastertype=11  and (name='" & Replace(CStr(ReportFilters(8)), "'", "''") & "' or alias='" & Replace(CStr(ReportFilters(8)), "'", "''") & "') )  "
                ElseIf ReportFilters(6) = "GROUP" Then
                    tmpsql = tmpsql & " and mastercode2 in (select code from master1 where mastertype=11 and parentgrp in (" & GetMC_GroupCode(ReportFilters(7)) & "-1))  "
                ElseIf ReportFilters(6) = "SELECTED" Then
                    tmpsql = tmpsql & " and mastercode2 in (" & AppGlobals.TempSelectedMC & ")  "
                End If
                tmpsql = tmpsql & " and dated >= " & _
               pub_CDateFromat(CDate(ReportFilters(9)), 0, False) & "  and dated <= " & _
               pub_CDateFromat(CDate(ReportFilters(10)), 0, False) & " "
                tmpsql = tmpsql & "  group by mastercode1 ,v4"
                rset5 = QueryExecutor.RunSqlQueryReturn(tmpsql, 1)
                ' Progress and the abort check advance per party only, so a party with many items
                ' runs its inner loop to the end.
                Do While rset5.EOF = False
                    Amt = 0
                    If ReportFilters(15) = "Item Basic Amount" Then
                        Amt = rset5.Fields("amt").Value
                    ElseIf ReportFilters(15) = "Item Cost Amount" Then
                        Amt = rset5.Fields("amt1").Value
                    End If
                    ' Here row is cleared for each item of the party, so a field this item leaves
                    ' null shows blank. Each field below overwrites only its own slot.
                    row(0) = "" : row(1) = "" : row(2) = "" : row(3) = ""
                    row(4) = "" : row(5) = "" : row(6) = "" : row(7) = ""
                    row(8) = "" : row(9) = "" : row(10) = ""
                    If IsDBNull(rset5.Fields("itemname").Value) = False Then
                        row(0) = rset5.Fields("itemname").Value
                    End If
                    If IsDBNull(rset5.Fields("qty").Value) = False Then
                        row(1) = NumberToWords.FormatNumber((rset5.Fields("qty").Value * -1), 2)
                        If Len(Trim(Throw_Total_Footer(1))) = 0 Then Throw_Total_Footer(1) = 0
                        Throw_Total_Footer(1) = NumberToWords.FormatNumber(Throw_Total_Footer(1) + CDbl(rset5.Fields("qty").Value * -1), 2)
                    End If
                    If IsDBNull(rset5.Fields("mainunit").Value) = False Then
                        row(2) = rset5.Fields("mainunit").Value
                    End If
                    k1 = 3
                    If ReportFilters(11) = "Y" Then
                        Dim tmpval As Double = RateFromQty_PartyItemWise(Amt, rset5.Fields("qty").Value)
                        row(k1) = NumberToWords.FormatNumber(tmpval, 2)
                        If Len(Trim(Throw_Total_Footer(k1))) = 0 Then Throw_Total_Footer(k1) = 0
                        Throw_Total_Footer(k1) = NumberToWords.FormatNumber(Throw_Total_Footer(k1) + tmpval, 2)
                        k1 = k1 + 1
                    End If
                    If ReportFilters(12) = "Y" Then
                        If IsDBNull(rset5.Fields("altqty").Value) = False Then
                            row(k1) = NumberToWords.FormatNumber((rset5.Fields("altqty").Value * -1), 2)
                            If Len(Trim(Throw_Total_Footer(k1))) = 0 Then Throw_Total_Footer(k1) = 0
                            Throw_Total_Footer(k1) = NumberToWords.FormatNumber(Throw_Total_Footer(k1) + CDbl(rset5.Fields("altqty").Value * -1), 2)
                        End If
                        k1 = k1 + 1
                        If IsDBNull(rset5.Fields("altunit").Value) = False Then
                            row(k1) = rset5.Fields("altunit").Value
                        End If
                        k1 = k1 + 1
                    End If
                    If ReportFilters(11) = "Y" And ReportFilters(12) = "Y" Then
                        Dim tmpval As Double = RateFromQty_PartyItemWise(Amt, rset5.Fields("altqty").Value)
                        row(k1) = NumberToWords.FormatNumber(tmpval, 2)
                        If Len(Trim(Throw_Total_Footer(k1))) = 0 Then Throw_Total_Footer(k1) = 0
                        Throw_Total_Footer(k1) = NumberToWords.FormatNumber(Throw_Total_Footer(k1) + tmpval, 2)
                        k1 = k1 + 1
                    End If
                    If ReportFilters(13) = "Y" Then
                        If IsDBNull(rset5.Fields("subqty").Value) = False Then
                            row(k1) = NumberToWords.FormatNumber((rset5.Fields("subqty").Value * -1), 2)
                            If Len(Trim(Throw_Total_Footer(k1))) = 0 Then Throw_Total_Footer(k1) = 0
                            Throw_Total_Footer(k1) = NumberToWords.FormatNumber(Throw_Total_Footer(k1) + CDbl(rset5.Fields("subqty").Value * -1), 2)
                        End If
                        k1 = k1 + 1
                        If IsDBNull(rset5.Fields("subunit").Value) = False Then
                            row(k1) = rset5.Fields("subunit").Value
                        End If
                        k1 = k1 + 1
                    End If
                    If ReportFilters(13) = "Y" And ReportFilters(11) = "Y" Then
                        Dim tmpval As Double = RateFromQty_PartyItemWise(Amt, rset5.Fields("subqty").Value)
                        row(k1) = NumberToWords.FormatNumber(tmpval, 2)
                        If Len(Trim(Throw_Total_Footer(k1))) = 0 Then Throw_Total_Footer(k1) = 0
                        Throw_Total_Footer(k1) = NumberToWords.FormatNumber(Throw_Total_Footer(k1) + tmpval, 2)
                        k1 = k1 + 1
                    End If
                    If IsDBNull(Amt) = False Then
                        row(k1) = NumberToWords.FormatNumber(Amt, 2)
                        If Len(Trim(Throw_Total_Footer(k1))) = 0 Then Throw_Total_Footer(k1) = 0
                        Throw_Total_Footer(k1) = NumberToWords.FormatNumber(Throw_Total_Footer(k1) + Amt, 2)
                    End If
                    lvt = New ListViewItem(row)
                    ' Detail rows use the same OnePartyOneItem Tag shape as the single-party
                    ' summarized case. Here the names come from MasterData.MasterCode2Name on this
                    ' party's v1 and the item's mastercode1, so each row drills into its own party
                    ' and item whatever the party filter was.
                    lvt.Tag = "OnePartyOneItem" & ";"
                    For j As Integer = 0 To ReportFilters.Count - 1
                        If j = 0 Then
                            lvt.Tag = lvt.Tag & MasterData.MasterCode2Name(rset.Fields("v1").Value) & ";"
                        ElseIf j = 3 Then
                            lvt.Tag = lvt.Tag & MasterData.MasterCode2Name(rset5.Fields("mastercode1").Value) & ";"
                        ElseIf j > 5 Then
                            lvt.Tag = lvt.Tag & ReportFilters(j) & ";"
                        End If
                    Next
                    MastList.Items.Add(lvt)
                    rset5.MoveNext()
                Loop
                rset.MoveNext()
            Loop
        End If
        ' Reached only after the loops finish. reportAbort ends True here, so a later run's loops
        ' exit at their first record unless the caller clears it first.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' OrElse checks for DBNull before CDbl runs, and a zero quantity returns 0 before dividing.
    ''' The quantity's sign is flipped before dividing: Amt 900 with qty -4 gives 225, while a
    ''' positive qty of 4 gives -225.
    ''' </summary>
    Private Function RateFromQty_PartyItemWise(ByVal Amt As Double, ByVal qty As Object) As Double
        If IsDBNull(qty) OrElse CDbl(qty) = 0 Then Return 0
        Return Amt / (CDbl(qty) * -1)
    End Function
End Class
