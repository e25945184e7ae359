' Builds a columnar party-wise sales report in a ListView, with one row per party and one column
' per item, optionally followed by an amount column for each item, and party totals at the right.
' An item query first sets the column headers. A grouped transaction query then returns rows per
' item and party. The loop gathers one party's cells in a shared Row buffer and adds the finished
' ListViewItem when the party code changes. A second query per row fills the total columns, and
' the AppGlobals abort flag lets the caller stop a run.
Imports ADODB

Partial Public Class MixReport

    ''' <summary>
    ''' ReportFilters is read by position: 0-2 are party mode, group and name; 3-5 are item mode,
    ''' group and name; 6-7 are the MC flag and name; 8-9 are the date range; 11 is the quantity
    ''' unit; 12 turns on amount columns; 13 shows blank parties; 14 is the voucher selection.
    ''' </summary>
    Public Sub loadSalesPartyWiseColumnarAutoConfigured(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim cnt As Integer
        Dim clsmain As MixReport = Me
        Dim reportprogresscount As Long
        ' A call made while RefreshReport is checked and after a run has already set ReportReload
        ' does not rebuild. It sets the shared abort flag, which the row loop below polls, and
        ' exits through the cleanup label.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            GoTo Last1
        End If

        ReportReload = True

        LableHading.Text = "Party Wise Sales Analysis"

        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()

        'Fill Header and Footer
        clsmain.funcsetheaderfooter(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        Dim Query As String
        Dim RS_Master As ADODB.Recordset

        ' The item filter mode decides which items become columns; ALL takes only items that
        ' appear in tran2 rows with trantype 1 and vchtype 9.
        If ReportFilters(3) = "ALL" Then
            Query = "select code,name from master1 as m where m.code in(select mastercode1 from tran2 as t where t.trantype=1 and t.vchtype=9) and mastertype=6"
        ElseIf ReportFilters(3) = "GROUP" Then
            Query = "select code,name from master1 as m where m.Parentgrp=" & AppGlobals.MasterData.MasterName2Code(ReportFilters(4), 6, 0) & " and mastertype=6"
        ElseIf ReportFilters(3) = "ONE" Then
            Query = "select code,name from master1 as m where m.code=" & AppGlobals.MasterData.MasterName2Code(ReportFilters(5), 6, 0) & " and mastertype=6"
        ElseIf ReportFilters(3) = "SELECTED" Then
            Query = "select code,name from master1 as m where m.code in(" & AppGlobals.TempSelectedItem & ") and mastertype=6"
        ElseIf ReportFilters(3) = "CATEGORY" Then
            Query = "select code,name from master1 as m where m.code in(select mastercode from mastercategory where catecode=" & AppGlobals.MasterData.MasterName2Code(ReportFilters(5), 121, 0) & ") and mastertype=6"
        End If

        RS_Master = New ADODB.Recordset
        RS_Master = AppGlobals.QueryExecutor.RunSqlQueryReturn(Query, 1)

        'find column count
        Dim i As Integer
        Dim j As Integer
        Dim x As Integer

        ' With amounts on, each item takes two columns. Columnnames(x) has x+1 slots, so the last
        ' slot stays empty, and the header loop stops at Length-2 to skip it. Example: 3 items
        ' with amounts give x=6, seven slots and six item columns.
        If ReportFilters(12) = "Y" Then
            x = RS_Master.RecordCount * 2
        Else
            x = RS_Master.RecordCount
        End If

        Dim Columnnames(x) As String
        Dim ColumnnamesI(RS_Master.RecordCount) As String

        i = 0
        j = 0
        If RS_Master.RecordCount > 0 Then
            For cnt = 0 To RS_Master.RecordCount - 1
                If ReportFilters(12) = "Y" Then
                    Columnnames(i) = RS_Master.Fields("name").Value
                    Columnnames(i + 1) = "Amount"
                    i = i + 2
                Else
                    Columnnames(i) = RS_Master.Fields("name").Value
                    i = i + 1
                End If
                RS_Master.MoveNext()
            Next
        End If

        'Prepare Column Headers

        'Fill Header and Footer
        clsmain.funcsetheaderfooter(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        ' Resulting order with amounts is Party, item1, Amount, item2, Amount, …, Total Qty.,
        ' Total Amount; without amounts the Amount and Total Amount columns are left out. The cell
        ' fill loop and the total index q below rely on this order.
        MastList.Columns.Add("Party", 300, HorizontalAlignment.Left)

        For cnt = 0 To Columnnames.Length - 2
            MastList.Columns.Add(Columnnames(cnt), 100, HorizontalAlignment.Right)
        Next
        MastList.Columns.Add("Total Qty.", 100, HorizontalAlignment.Right)
        If ReportFilters(12) = "Y" Then
            MastList.Columns.Add("Total Amount", 100, HorizontalAlignment.Right)
        End If

        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True


        'Fill Header and Footer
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

        ' Companies using the BS date type show converted dates; all others show the stored dates
        ' as dd-MM-yyyy.
        If AppGlobals.Comp_CompanyDateType = BSDateType Then
            Lbl_Header5.Text = "Date From : " + BSDate(ReportFilters(8)) + " To : " + BSDate(ReportFilters(9))
        Else
            Lbl_Header5.Text = "Date From : " + Format(CDate(ReportFilters(8)), "dd-MM-yyyy") + " To : " + Format(CDate(ReportFilters(9)), "dd-MM-yyyy")

        End If

        ' Row is the working cell buffer for the current party. It has more slots than there are
        ' columns, and ListViewItem(Row) turns each slot into a sub-item.
        Dim Row(Columnnames.Length + 10) As String
        Dim q As Integer

        q = 0

        Dim mLI As New ListViewItem
        'Fill Qty
        Dim qty As String
        ' Groups sales transactions by item (mastercode1) and party (v150), summing the three
        ' quantity fields and the amount; each party name is looked up from master1.
        qty = "select  mastercode1,v150,(select name from master1 as m where m.code=tran2.v150) as partyname,sum(v145) as mqty, sum(v146) as aqty, sum(v147) as sqty,sum(v19) as amount"
        qty += " from tran2"
        qty += " where trantype=1"

        qty += " and dated>=" & gridDateStr(CDate(ReportFilters(8)), 0, False) & " and dated<=" & gridDateStr(CDate(ReportFilters(9)), 0, False) & ""


        If ReportFilters(0) = "ALL" Then
            qty += ""
        ElseIf ReportFilters(0) = "GROUP" Then
            ' The literal -1 is appended after the group code string so that the IN list ends in a
            ' value.
            qty += " and  v150 in (select code from master1 where Parentgrp in (" & GetMasterGrpString(ReportFilters(1), False) & "-1))"
        ElseIf ReportFilters(0) = "ONE" Then
            qty += " and v150 = " & AppGlobals.MasterData.MasterName2Code(ReportFilters(2), 2, 0)
        ElseIf ReportFilters(0) = "SELECTED" Then
            qty += " and v150 in ( " & AppGlobals.TempSelectedAccount & ") "
        ElseIf ReportFilters(0) = "CATEGORY" Then
            qty += " and v150 in (select mastercode from mastercategory where catecode=" & AppGlobals.MasterData.MasterName2Code(ReportFilters(2), 101, 0) & ") "
        End If


        If ReportFilters(3) = "ALL" Then
            qty += ""
        ElseIf ReportFilters(3) = "GROUP" Then
            qty += " and  Mastercode1 in (select code from master1 where parentgrp in (" & GetMastItemString(ReportFilters(4)) & "-1))"
        ElseIf ReportFilters(3) = "ONE" Then
            qty += " and Mastercode1 = " & AppGlobals.MasterData.MasterName2Code(ReportFilters(5), 6, 0)
        ElseIf ReportFilters(3) = "SELECTED" Then
            qty += " and Mastercode1 in ( " & AppGlobals.TempSelectedItem & ") "
        ElseIf ReportFilters(3) = "CATEGORY" Then
            qty += " and Mastercode1 in (select mastercode from mastercategory where catecode=" & AppGlobals.MasterData.MasterName2Code(ReportFilters(5), 121, 0) & ") "
        End If

        ' Nett Sale and Sales And Sales Return add the same voucher filter; Sales Only keeps
        ' vchtype 9 and Sales Return Only keeps vchtype 3.
        If ReportFilters(14) = "Nett Sale" Then
            qty += " and vchtype in(9,3)"
        ElseIf ReportFilters(14) = "Sales And Sales Return" Then
            qty += " and vchtype in(9,3)"
        ElseIf ReportFilters(14) = "Sales Only" Then
            qty += " and vchtype=9"
        ElseIf ReportFilters(14) = "Sales Return Only" Then
            qty += " and vchtype=3"
        End If


        If ReportFilters(6) = "Y" Then
            qty += " and mastercode2 in (" & AppGlobals.MasterData.MasterName2Code(ReportFilters(7), 11, 0) & ")"
        End If

        qty += " group by mastercode1,v150"
        ' The loop below treats consecutive rows with the same v150 as one party, so rows must be
        ' ordered by party. With blank parties on, the union is ordered by partyname and adds
        ' every party under the ReportFilters(1) group with zero sums and mastercode1 0.
        If ReportFilters(13) <> "Y" Then
            qty += " order by v150"
        End If
        If ReportFilters(13) = "Y" Then
            qty += " union all"
            qty += " select 0,code as v150,name as partyname,0,0,0,0 from master1 where mastertype=2 and Parentgrp in (" & GetMasterGrpString(ReportFilters(1), False) & "-1) order by partyname"
        End If

        Dim RSQty As ADODB.Recordset

        Dim HoldMaster1 As Long
        ' HoldMaster1 holds the party of the row being built. This large constant marks that no
        ' party has been seen yet, and -850 is used below as a temporary marker.
        HoldMaster1 = 3333333333333333333

        RSQty = New ADODB.Recordset
        RSQty = AppGlobals.QueryExecutor.RunSqlQueryReturn(qty, 1)
        reportprogresscount = 1
        If RSQty.RecordCount > 0 Then

            Do Until RSQty.EOF
                If AppGlobals.reportAbort = True Then
                    GoTo Last1
                End If
                ' The counter starts at 1, so with 4 rows the bar shows 25, 50, 75 and then 100.
                PrgressBar.Value = (reportprogresscount / RSQty.RecordCount) * 100
                reportprogresscount = reportprogresscount + 1

                Dim PartyCode As Long = 0
                ' A null party code is treated as 0.
                If Not IsDBNull(RSQty.Fields("v150").Value) Then PartyCode = RSQty.Fields("v150").Value

                ' For a repeat of the previous party, HoldMaster1 becomes -850 so the fill block
                ' below still runs and adds this item's cells to the same Row. A new party after
                ' the first adds mLI, which holds the previous party's row, and then clears the
                ' buffer.
                If HoldMaster1 <> 3333333333333333333 And HoldMaster1 = PartyCode Then
                    HoldMaster1 = -850
                Else
                    If HoldMaster1 <> 3333333333333333333 Then
                        MastList.Items.Add(mLI)
                        For j = 0 To Columnnames.Length Step 1
                            Row(j) = ""
                        Next
                    End If
                End If

                If HoldMaster1 = 3333333333333333333 Or HoldMaster1 <> PartyCode Then

                    If ReportFilters(13) = "Y" Then 'Show Blank Parties
                        ' HoldMaster1 is -850 or the previous party at this point, so the name is
                        ' written for both new and repeated parties.
                        If HoldMaster1 <> PartyCode And Not IsDBNull(RSQty.Fields("v150").Value) Then
                            Row(0) = RSQty.Fields("partyname").Value
                        Else
                            Row(0) = ""
                        End If
                        HoldMaster1 = PartyCode
                    Else

                        HoldMaster1 = PartyCode
                        If Not IsDBNull(RSQty.Fields("v150").Value) Then
                            Row(0) = RSQty.Fields("partyname").Value
                        Else
                            Row(0) = ""
                        End If
                    End If

                    If ReportFilters(12) = "Y" Then

                        ' Cells are placed by matching the column header text to the item's name,
                        ' so a value goes into every column whose header equals that name.
                        ' ReportFilters(11) picks the quantity field: Main uses mqty, Alternate
                        ' aqty, Sub sqty. Example: an item at column 3 fills Row(3) with its
                        ' quantity and Row(4) with its amount.
                        For col As Integer = 1 To MastList.Columns.Count - 2
                            If MastList.Columns.Item(col).Text = AppGlobals.MasterData.MasterCode2Name(RSQty.Fields("mastercode1").Value) Then
                                If ReportFilters(11) = "Main" Then
                                    Row(col) = FormatFixed(RSQty.Fields("mqty").Value, 2)
                                    Row(col + 1) = FormatFixed(RSQty.Fields("amount").Value, 2)

                                ElseIf ReportFilters(11) = "Alternate" Then
                                    Row(col) = FormatFixed(RSQty.Fields("aqty").Value, 2)
                                    Row(col + 1) = FormatFixed(RSQty.Fields("amount").Value, 2)
                                ElseIf ReportFilters(11) = "Sub" Then
                                    Row(col) = FormatFixed(RSQty.Fields("sqty").Value, 2)
                                    Row(col + 1) = FormatFixed(RSQty.Fields("amount").Value, 2)
                                End If

                            End If
                        Next
                    Else
                        ' Without amounts the search range runs to Count-1 and includes the Total
                        ' Qty. column, which is overwritten later anyway.
                        For col As Integer = 1 To MastList.Columns.Count - 1
                            If MastList.Columns.Item(col).Text = AppGlobals.MasterData.MasterCode2Name(RSQty.Fields("mastercode1").Value) Then
                                If ReportFilters(11) = "Main" Then
                                    Row(col) = FormatFixed(RSQty.Fields("mqty").Value, 2)

                                ElseIf ReportFilters(11) = "Alternate" Then
                                    Row(col) = FormatFixed(RSQty.Fields("aqty").Value, 2)
                                ElseIf ReportFilters(11) = "Sub" Then
                                    Row(col) = FormatFixed(RSQty.Fields("sqty").Value, 2)
                                End If

                            End If
                        Next
                    End If

                End If

                'Fill Party Total
                Dim partyqty As String
                Dim rspartyqty As ADODB.Recordset
                Dim pqty As Double
                Dim Pamt As Double

                ' This query runs once per grouped row, even for repeated rows of the same party.
                ' It filters only by party, dates and voucher selection, so the totals include
                ' items and MCs outside the columns shown.
                partyqty = "select sum(v145) as mqty,sum(v146) as aqty,sum(v147) as sqty, sum(v19) as amount from tran2"
                partyqty = partyqty + " where trantype=1 and v150=" & PartyCode & " "
                partyqty += " and dated>=" & gridDateStr(CDate(ReportFilters(8)), 0, False) & " and dated<=" & gridDateStr(CDate(ReportFilters(9)), 0, False) & " "


                If ReportFilters(14) = "Nett Sale" Then
                    partyqty += " and vchtype in(9,3)"
                ElseIf ReportFilters(14) = "Sales And Sales Return" Then
                    partyqty += " and vchtype in(9,3)"
                ElseIf ReportFilters(14) = "Sales Only" Then
                    partyqty += " and vchtype=9"
                ElseIf ReportFilters(14) = "Sales Return Only" Then
                    partyqty += " and vchtype=3"
                End If

                rspartyqty = New ADODB.Recordset
                rspartyqty = AppGlobals.QueryExecutor.RunSqlQueryReturn(partyqty, 1)


                Do While Not rspartyqty.EOF

                    ' If either sum is null, both totals become 0. The total column always uses
                    ' the main quantity sum, whatever unit ReportFilters(11) selects.
                    If Not IsDBNull(rspartyqty.Fields("mqty").Value) And Not IsDBNull(rspartyqty.Fields("amount").Value) Then
                        pqty = rspartyqty.Fields("mqty").Value
                        Pamt = rspartyqty.Fields("amount").Value
                    Else
                        pqty = 0
                        Pamt = 0
                    End If

                    rspartyqty.MoveNext()

                Loop

                ' q is the Total Qty. index. Example: 3 items with amounts give 9 columns, so q=7,
                ' Row(7) gets the quantity and Row(8) the amount; without amounts 5 columns give
                ' q=4.
                If ReportFilters(12) = "Y" Then
                    q = MastList.Columns.Count - 2
                Else
                    q = MastList.Columns.Count - 1
                End If

                Row(q) = FormatFixed(pqty, 2)
                If ReportFilters(12) = "Y" Then
                    Row(q + 1) = FormatFixed(Pamt, 2)
                End If

                If HoldMaster1 <> PartyCode Then
                    MastList.Items.Add(mLI)
                    For j = 0 To Columnnames.Length Step 1
                        Row(j) = ""
                    Next
                End If

                ' mLI is rebuilt from Row after every grouped row, so when the party changes it
                ' holds that party's latest cells. It is added only at the next party change or
                ' after the loop.
                mLI = New ListViewItem(Row)

                RSQty.MoveNext()

            Loop

            ' The last party never meets a party change, so its row is built and added here.
            mLI = New ListViewItem(Row)
            MastList.Items.Add(mLI)
            For j = 0 To Columnnames.Length Step 1
                Row(j) = ""
            Next
        End If
' Completion, abort and the refresh stop all arrive here. This code leaves the abort flag set,
' hides the progress bar and pumps messages so the form repaints.
Last1:
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub

End Class
