' Builds a sales analysis into a ListView: it resets the list, lays out columns according to
' filter flags, then queries summed sale lines from tran2 and adds one row per item. In Summarized
' mode each row totals one item across the chosen scope and date range. Otherwise each party found
' in tran1 gets a banner row, followed by that party's item rows. Every row fills its cells with
' the running index J, and the same index is used for Throw_Total_Footer, so footer totals build
' up per visible column. A call made while a report is loaded and RefreshReport is checked only
' raises the abort flags and returns.
Partial Public Class SaleAnalysRepModule
    ''' <summary>
    ''' ReportFilters is read by position: 0 is the scope (ONE, ALL, GROUP or SELECTED), 1 the group
    ''' name, 2 the single MC name, 3 and 4 the from and to dates, 5, 6 and 7 the "Y" flags for
    ''' price, alt and sub columns, and 8 the mode, where "Summarized" picks the first branch.
    ''' </summary>
    Sub loadAllPartyAllItemSaleAnalysis(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim i As Long
        ' Setting reportAbort here, then pumping messages, lets a Summarized loop still running
        ' from an earlier call see the flag at its abort check and stop.
        If RefreshReport.Checked And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            Exit Sub
            'Wait for the report to end and as soon as user enter the Esc ReportAbort is False Then call the report start 
        End If
        ' Marks the report as loaded, so a later call with RefreshReport checked takes the early
        ' exit above.
        ReportReload = True
        LableHading.Text = " All Party All Item Sale Analysis"
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()
        DSRN_refresh(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        ' Column order must match the order in which the row loops fill Totalfr_Temp. With price
        ' and alt set and sub off, the layout is Item Name 0, Qty 1, Unit 2, Price 3, Alt Qty 4,
        ' Alt Unit 5, Alt Price 6, Amount 7.
        MastList.Columns.Add("Item Name", 330, HorizontalAlignment.Left)
        MastList.Columns.Add("Qty", 100, HorizontalAlignment.Right)
        MastList.Columns.Add("Unit", 60, HorizontalAlignment.Left)
        If ReportFilters.Item(5) = "Y" Then MastList.Columns.Add("Price", 100, HorizontalAlignment.Right)
        If ReportFilters.Item(6) = "Y" Then
            MastList.Columns.Add("Alt Qty", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Alt Unit", 60, HorizontalAlignment.Left)
        End If
        ' Alt Price needs both the price and alt flags, the same test the row loops use, so header
        ' and cells stay aligned.
        If ReportFilters.Item(5) = "Y" And ReportFilters.Item(6) = "Y" Then MastList.Columns.Add("Alt Price", 100, HorizontalAlignment.Right)
        If ReportFilters.Item(7) = "Y" Then
            MastList.Columns.Add("Sub Qty", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Sub Unit", 60, HorizontalAlignment.Left)
        End If
        If ReportFilters.Item(5) = "Y" And ReportFilters.Item(7) = "Y" Then MastList.Columns.Add("Sub Price", 100, HorizontalAlignment.Right)
        MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True

        AllSettings("AllPartyAllItemSaleAnalysis", MastList)

        ' Eleven slots (0 to 10) cover the widest layout: three fixed columns, Price, two alt
        ' columns, Alt Price, two sub columns, Sub Price and Amount.
        Dim Totalfr_Temp(10), MC_HEADER As String
        Dim Lvi As ListViewItem
        Dim RsTemp1, RsTemp3 As ADODB.Recordset
        Dim Sql_Filters As String
        Dim J As Integer
        ' These are Double, so each division below keeps its fraction before formatting.
        ' For example, an amount of 250 over a quantity of 3 shows 83.33.
        Dim Price, AltPrice, SubPrice As Double
        DSRN_refresh(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        J = 0
        ' A scope value other than these four leaves Lbl_Header2 as it was.
        If ReportFilters.Item(0) = "ONE" Then
            Lbl_Header2.Text = "MC : " & ReportFilters.Item(2)
        ElseIf ReportFilters.Item(0) = "ALL" Then
            Lbl_Header2.Text = "MC : All "
        ElseIf ReportFilters.Item(0) = "GROUP" Then
            Lbl_Header2.Text = "MC Group- " & ReportFilters.Item(1)
        ElseIf ReportFilters.Item(0) = "SELECTED" Then
            Lbl_Header2.Text = "MC : Selected"
        End If
        ' The date line depends on the company date type: MDY companies use _FD, and all others
        ' get dd-MM-yyyy.
        If AppGlobals.Comp_CompanyDateType = MDY Then
            Lbl_Header3.Text = "From : " & _FD(ReportFilters.Item(3)) & " To : " & _FD(ReportFilters.Item(4))
        Else
            Lbl_Header3.Text = "From : " & Format(CDate(ReportFilters.Item(3)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters.Item(4)), "dd-MM-yyyy")
        End If
        If ReportFilters.Item(8) = "Summarized" Then

            ' Sums quantity (v145, v146, v147) and amount (v19) per item and main-unit code v4,
            ' and looks up item and unit names in master1 through correlated subqueries.
            Sql_Filters = " select  sum(v145) as qty ,sum(v146) as altqty , sum(v147) as subqty , mastercode1 , sum(v19) as amt , sum(v6) as altprice , sum(v9) as subprice"
            Sql_Filters = Sql_Filters & "  , (select name from master1 where code=tran2.mastercode1) as itemname "
            Sql_Filters = Sql_Filters & "  ,  (select name from master1 where code=tran2.v4) as mainunit "
            Sql_Filters = Sql_Filters & "  , (select name from master1 where code in  (select v4 from master1 where code=tran2.mastercode1)) as altunit "
            Sql_Filters = Sql_Filters & "  , (select name from master1 where code in  (select v8 from master1 where code=tran2.mastercode1)) as subunit "
            ' The clause ends in "and" and the date test follows, so each scope branch below must
            ' also end in "and". ALL adds nothing and goes straight to the dates.
            Sql_Filters = Sql_Filters & "   from tran2 where vchtype in (9,3) and trantype=1 and "
            If ReportFilters.Item(0) = "ONE" Then
                ' Single quotes are doubled so a name with an apostrophe stays inside the SQL
                ' literal. The party can match either by name or by alias.
                Sql_Filters = Sql_Filters & "   mastercode2 in (select code from master1 where  mastertype=11  and (name='" & Replace(ReportFilters.Item(2), "'", "''") & "' or alias='" & Replace(ReportFilters.Item(2), "'", "''") & "') ) and  "
            ElseIf ReportFilters.Item(0) = "GROUP" Then
                ' The GetSubGroups text is followed directly by "-1", so it must end in a comma
                ' for the list to parse. An empty result gives just (-1).
                Sql_Filters = Sql_Filters & "  mastercode2 in (select code from master1 where mastertype=11 and parentgrp in (" & GetSubGroups(ReportFilters.Item(1)) & "-1)) and   "
            ElseIf ReportFilters.Item(0) = "SELECTED" Then
                ' AppGlobals.TempSelectedMC must already hold a non-empty, comma-separated list of
                ' codes.
                Sql_Filters = Sql_Filters & "  mastercode2 in (" & AppGlobals.TempSelectedMC & ") and"
            End If
            Sql_Filters = Sql_Filters & "  dated >= " & _CDT(CDate(ReportFilters.Item(3)), 0, False) & "  and dated <= " & _CDT(CDate(ReportFilters.Item(4)), 0, False) & "  "
            ' Grouping by v4 as well as the item means an item sold under two main-unit codes
            ' produces two rows.
            Sql_Filters = Sql_Filters & "  group by mastercode1 ,v4"
            RsTemp1 = New ADODB.Recordset
            RsTemp1 = QueryExecutor.RunSqlQueryReturn(Sql_Filters, 1)

            MC_HEADER = ""
            i = 1
            Do While Not RsTemp1.EOF
                ' Leaves at once when an abort is signalled, keeping the rows added so far and
                ' skipping the cleanup at the end.
                If AppGlobals.reportAbort = True Then Exit Sub
                ' i starts at 1, so with four records the bar shows 25, 50, 75 and 100.
                PrgressBar.Value = (i / RsTemp1.RecordCount) * 100
                i += 1

                ' The array is reused for every row, so all slots are blanked first. Cells not
                ' filled for this row then cannot carry values from the previous one.
                Totalfr_Temp(0) = ""
                Totalfr_Temp(1) = ""
                Totalfr_Temp(2) = ""
                Totalfr_Temp(3) = ""
                Totalfr_Temp(4) = ""
                Totalfr_Temp(5) = ""
                Totalfr_Temp(6) = ""
                Totalfr_Temp(7) = ""
                Totalfr_Temp(8) = ""
                Totalfr_Temp(9) = ""
                Totalfr_Temp(10) = ""

                Totalfr_Temp(0) = RsTemp1.Fields("itemname").Value
                ' Quantities and amounts are negated for display; a summed qty of -12 shows as 12
                ' after AmtFormat.
                Totalfr_Temp(1) = AmtFormat(RsTemp1.Fields("qty").Value * -1, 2)
                ' A blank footer slot is set to 0 so CDbl can read it. The running total is then
                ' kept as AmtFormat text, e.g. 12 plus 5 becomes the formatted 17.
                If Len(Trim(Throw_Total_Footer(1))) = 0 Then Throw_Total_Footer(1) = 0
                Throw_Total_Footer(1) = AmtFormat(CDbl(Throw_Total_Footer(1)) + CDbl(RsTemp1.Fields("qty").Value * -1), 2)

                Totalfr_Temp(2) = RsTemp1.Fields("mainunit").Value
                ' J starts after the three fixed cells, and each enabled optional column moves it
                ' on, keeping it in step with the column layout.
                J = 3
                If ReportFilters.Item(5) = "Y" Then
                    ' amt and qty are both sums with the same sign, so the price shows positive;
                    ' -250 over -3 gives 83.33. The footer adds up each row's price.
                    Price = RsTemp1.Fields("amt").Value / RsTemp1.Fields("qty").Value
                    Totalfr_Temp(J) = AmtFormat(Price, 2)
                    If Len(Trim(Throw_Total_Footer(J))) = 0 Then Throw_Total_Footer(J) = 0
                    Throw_Total_Footer(J) = AmtFormat(CDbl(Throw_Total_Footer(J)) + Price, 2)
                    J = J + 1
                End If
                If ReportFilters.Item(6) = "Y" Then
                    Totalfr_Temp(J) = AmtFormat(RsTemp1.Fields("altqty").Value * -1, 2)
                    If Len(Trim(Throw_Total_Footer(J))) = 0 Then Throw_Total_Footer(J) = 0
                    Throw_Total_Footer(J) = AmtFormat(CDbl(Throw_Total_Footer(J)) + CDbl(RsTemp1.Fields("altqty").Value * -1), 2)
                    J = J + 1
                    ' An item without an alt unit gives DBNull. The empty cell still uses up a
                    ' slot, so Amount stays under its header.
                    If IsDBNull(RsTemp1.Fields("altunit").Value) = False Then
                        Totalfr_Temp(J) = RsTemp1.Fields("altunit").Value
                        J = J + 1
                    Else
                        Totalfr_Temp(J) = ""
                        J = J + 1
                    End If
                End If
                If (ReportFilters.Item(5) = "Y" And ReportFilters.Item(6) = "Y") Then
                    ' A null or zero alt quantity yields an alt price of 0 instead of a division.
                    If IsDBNull(RsTemp1.Fields("altqty").Value) OrElse RsTemp1.Fields("altqty").Value = 0 Then
                        AltPrice = 0
                    Else
                        AltPrice = RsTemp1.Fields("amt").Value / RsTemp1.Fields("altqty").Value
                    End If
                    Totalfr_Temp(J) = AmtFormat(AltPrice, 2)
                    If Len(Trim(Throw_Total_Footer(J))) = 0 Then Throw_Total_Footer(J) = 0
                    Throw_Total_Footer(J) = AmtFormat(CDbl(Throw_Total_Footer(J)) + AltPrice, 2)
                    J = J + 1
                End If

                If ReportFilters.Item(7) = "Y" Then
                    Totalfr_Temp(J) = AmtFormat(RsTemp1.Fields("subqty").Value * -1, 2)
                    If Len(Trim(Throw_Total_Footer(J))) = 0 Then Throw_Total_Footer(J) = 0
                    Throw_Total_Footer(J) = AmtFormat(CDbl(Throw_Total_Footer(J)) + CDbl(RsTemp1.Fields("subqty").Value * -1), 2)
                    J = J + 1
                    If IsDBNull(RsTemp1.Fields("subunit").Value) = False Then
                        Totalfr_Temp(J) = RsTemp1.Fields("subunit").Value
                        J = J + 1
                    Else
                        Totalfr_Temp(J) = ""
                        J = J + 1
                    End If
                End If

                If ReportFilters.Item(5) = "Y" And ReportFilters.Item(7) = "Y" Then
                    If IsDBNull(RsTemp1.Fields("subqty").Value) OrElse RsTemp1.Fields("subqty").Value = 0 Then
                        SubPrice = 0
                    Else
                        SubPrice = RsTemp1.Fields("amt").Value / RsTemp1.Fields("subqty").Value
                    End If
                    Totalfr_Temp(J) = AmtFormat(SubPrice, 2)
                    If Len(Trim(Throw_Total_Footer(J))) = 0 Then Throw_Total_Footer(J) = 0
                    Throw_Total_Footer(J) = AmtFormat(CDbl(Throw_Total_Footer(J)) + SubPrice, 2)
                    J = J + 1
                End If

                ' Amount always goes in the slot J has reached, which is the last visible column.
                Totalfr_Temp(J) = AmtFormat(RsTemp1.Fields("amt").Value * -1, 2)
                If Len(Trim(Throw_Total_Footer(J))) = 0 Then Throw_Total_Footer(J) = 0
                Throw_Total_Footer(J) = AmtFormat(CDbl(Throw_Total_Footer(J)) + CDbl(RsTemp1.Fields("amt").Value * -1), 2)
                Lvi = New ListViewItem(Totalfr_Temp)

                ' The tag is "SalesOneItemAllParties;", the item name and ";", followed by every
                ' filter value, each ending in ";".
                Lvi.Tag = "SalesOneItemAllParties;" & "" & RsTemp1.Fields("itemname").Value & ";"
                For FilterIdx As Integer = 0 To ReportFilters.Count - 1
                    Lvi.Tag = Lvi.Tag & ReportFilters.Item(FilterIdx) & ";"
                Next
                MastList.Items.Add(Lvi)
                RsTemp1.MoveNext()
            Loop
        Else  'for detailed
            ' In detailed mode this first lists each distinct v1 from tran1 vouchers of type 9,
            ' with its master1 name, and treats each one as a party heading.
            Sql_Filters = ""
            Sql_Filters = " select v1,(select name from master1 where code = tran1.v1) as name from tran1 where vchtype=9 group by v1 "

            RsTemp1 = New ADODB.Recordset
            RsTemp1 = QueryExecutor.RunSqlQueryReturn(Sql_Filters, 1)

            Dim temp1 As Long

            MC_HEADER = ""
            ' Starts temp1 at a large value so that the first party's v1 differs from it and gets
            ' a banner, as long as no v1 equals this value.
            temp1 = 1000000000000000

            i = 1
            Do While Not RsTemp1.EOF
                ' Unlike the Summarized loop, this loop has no abort check, so a detailed run goes
                ' on to the end.
                PrgressBar.Value = (i / RsTemp1.RecordCount) * 100
                i += 1

                Totalfr_Temp(0) = ""
                Totalfr_Temp(1) = ""
                Totalfr_Temp(2) = ""
                Totalfr_Temp(3) = ""
                Totalfr_Temp(4) = ""
                Totalfr_Temp(5) = ""
                Totalfr_Temp(6) = ""
                Totalfr_Temp(7) = ""
                Totalfr_Temp(8) = ""
                Totalfr_Temp(9) = ""
                Totalfr_Temp(10) = ""

                ' The query groups by v1, so consecutive rows differ and every party gets a
                ' banner. The comparison only suppresses a repeated v1.
                If temp1 <> RsTemp1.Fields("v1").Value Then
                    Totalfr_Temp(0) = "*******  " & RsTemp1.Fields("name").Value & "  *******  "
                End If
                temp1 = RsTemp1.Fields("v1").Value
                ' The banner row has only the first cell set, and it is added before that party's
                ' item rows.
                Lvi = New ListViewItem(Totalfr_Temp)
                MastList.Items.Add(Lvi)

                RsTemp3 = New ADODB.Recordset

                Sql_Filters = " select  sum(v145) as qty ,sum(v146) as altqty , sum(v147) as subqty , sum (v2) as price  ,mastercode1 , sum(v19) as amt , sum(v6) as altprice , sum(v9) as subprice"
                Sql_Filters = Sql_Filters & "  , (select name from master1 where code=tran2.mastercode1) as itemname "
                Sql_Filters = Sql_Filters & "  ,  (select name from master1 where code=tran2.v4) as mainunit "
                Sql_Filters = Sql_Filters & "  , (select name from master1 where code in  (select v4 from master1 where code=tran2.mastercode1)) as altunit "
                Sql_Filters = Sql_Filters & "  , (select name from master1 where code in  (select v8 from master1 where code=tran2.mastercode1)) as subunit "
                Sql_Filters = Sql_Filters & "   from tran2 where "
                ' Limits tran2 lines to vouchers whose tran1 header carries this party's v1.
                Sql_Filters = Sql_Filters & "   vchcode in (select vchcode  from tran1 where v1 in (" & RsTemp1.Fields("v1").Value & "))  and "
                If ReportFilters.Item(0) = "ONE" Then
                    Sql_Filters = Sql_Filters & "   mastercode2 in (select code from master1 where  mastertype=11  and (name='" & Replace(ReportFilters.Item(2), "'", "''") & "' or alias='" & Replace(ReportFilters.Item(2), "'", "''") & "') ) and "
                ElseIf ReportFilters.Item(0) = "GROUP" Then
                    Sql_Filters = Sql_Filters & "  mastercode2 in (select code from master1 where mastertype=11 and parentgrp in (" & GetSubGroups(ReportFilters.Item(1)) & "-1)) and "
                ElseIf ReportFilters.Item(0) = "SELECTED" Then
                    Sql_Filters = Sql_Filters & "  mastercode2 in (" & AppGlobals.TempSelectedMC & ") and "
                End If
                ' The scope branches above end in "and", so this voucher-type test completes the
                ' clause.
                Sql_Filters = Sql_Filters & "  vchtype in (9,3) and trantype=1 "
                Sql_Filters = Sql_Filters & " and dated >= " & _CDT(CDate(ReportFilters.Item(3)), 0, False) & "  and dated <= " & _CDT(CDate(ReportFilters.Item(4)), 0, False) & "  "
                Sql_Filters = Sql_Filters & "  group by mastercode1 ,v4"
                RsTemp3 = QueryExecutor.RunSqlQueryReturn(Sql_Filters, 1)

                Do While Not RsTemp3.EOF
                    Totalfr_Temp(0) = RsTemp3.Fields("itemname").Value
                    Totalfr_Temp(1) = AmtFormat(RsTemp3.Fields("qty").Value * -1, 2)
                    If Len(Trim(Throw_Total_Footer(1))) = 0 Then Throw_Total_Footer(1) = 0
                    Throw_Total_Footer(1) = AmtFormat(CDbl(Throw_Total_Footer(1)) + CDbl(RsTemp3.Fields("qty").Value * -1), 2)
                    Totalfr_Temp(2) = RsTemp3.Fields("mainunit").Value
                    J = 3
                    If ReportFilters.Item(5) = "Y" Then
                        Price = RsTemp3.Fields("amt").Value / RsTemp3.Fields("qty").Value
                        Totalfr_Temp(J) = AmtFormat(Price, 2)
                        If Len(Trim(Throw_Total_Footer(J))) = 0 Then Throw_Total_Footer(J) = 0
                        Throw_Total_Footer(J) = AmtFormat(CDbl(Throw_Total_Footer(J)) + Price, 2)
                        J = J + 1
                    End If
                    If ReportFilters.Item(6) = "Y" Then
                        Totalfr_Temp(J) = AmtFormat(RsTemp3.Fields("altqty").Value * -1, 2)
                        If Len(Trim(Throw_Total_Footer(J))) = 0 Then Throw_Total_Footer(J) = 0
                        Throw_Total_Footer(J) = AmtFormat(CDbl(Throw_Total_Footer(J)) + CDbl(RsTemp3.Fields("altqty").Value * -1), 2)
                        J = J + 1
                        ' Does the same null-to-empty handling as the Summarized branch, written
                        ' as a single If expression.
                        Totalfr_Temp(J) = If(IsDBNull(RsTemp3.Fields("altunit").Value), "", RsTemp3.Fields("altunit").Value)
                        J = J + 1
                    End If
                    If (ReportFilters.Item(5) = "Y" And ReportFilters.Item(6) = "Y") Then
                        If IsDBNull(RsTemp3.Fields("altqty").Value) OrElse RsTemp3.Fields("altqty").Value = 0 Then
                            AltPrice = 0
                        Else
                            AltPrice = RsTemp3.Fields("amt").Value / RsTemp3.Fields("altqty").Value
                        End If
                        Totalfr_Temp(J) = AmtFormat(AltPrice, 2)
                        If Len(Trim(Throw_Total_Footer(J))) = 0 Then Throw_Total_Footer(J) = 0
                        Throw_Total_Footer(J) = AmtFormat(CDbl(Throw_Total_Footer(J)) + AltPrice, 2)
                        J = J + 1
                    End If
                    If ReportFilters.Item(7) = "Y" Then
                        Totalfr_Temp(J) = AmtFormat(RsTemp3.Fields("subqty").Value * -1, 2)
                        If Len(Trim(Throw_Total_Footer(J))) = 0 Then Throw_Total_Footer(J) = 0
                        Throw_Total_Footer(J) = AmtFormat(CDbl(Throw_Total_Footer(J)) + CDbl(RsTemp3.Fields("subqty").Value * -1), 2)
                        J = J + 1
                        Totalfr_Temp(J) = If(IsDBNull(RsTemp3.Fields("subunit").Value), "", RsTemp3.Fields("subunit").Value)
                        J = J + 1
                    End If

                    If ReportFilters.Item(5) = "Y" And ReportFilters.Item(7) = "Y" Then
                        If IsDBNull(RsTemp3.Fields("subqty").Value) OrElse RsTemp3.Fields("subqty").Value = 0 Then
                            SubPrice = 0
                        Else
                            SubPrice = RsTemp3.Fields("amt").Value / RsTemp3.Fields("subqty").Value
                        End If
                        Totalfr_Temp(J) = AmtFormat(SubPrice, 2)
                        If Len(Trim(Throw_Total_Footer(J))) = 0 Then Throw_Total_Footer(J) = 0
                        Throw_Total_Footer(J) = AmtFormat(CDbl(Throw_Total_Footer(J)) + SubPrice, 2)
                        J = J + 1
                    End If

                    Totalfr_Temp(J) = AmtFormat(RsTemp3.Fields("amt").Value * -1, 2)
                    If Len(Trim(Throw_Total_Footer(J))) = 0 Then Throw_Total_Footer(J) = 0
                    Throw_Total_Footer(J) = AmtFormat(CDbl(Throw_Total_Footer(J)) + CDbl(RsTemp3.Fields("amt").Value * -1), 2)
                    Lvi = New ListViewItem(Totalfr_Temp)
                    ' The tag is "OnePartyOneItem;", the party name, ";", the item name and ";",
                    ' with both names taken from MasterData.MasterCode2Name, then every filter
                    ' value, each ending in ";".
                    Lvi.Tag = "OnePartyOneItem;" & MasterData.MasterCode2Name(RsTemp1.Fields("v1").Value) & ";" & MasterData.MasterCode2Name(RsTemp3.Fields("mastercode1").Value) & ";"

                    For FilterIdx As Integer = 0 To ReportFilters.Count - 1
                        Lvi.Tag = Lvi.Tag & ReportFilters.Item(FilterIdx) & ";"
                    Next
                    MastList.Items.Add(Lvi)

                    RsTemp3.MoveNext()
                Loop
                ' Each party gets its own item recordset, which is closed before the outer loop
                ' moves to the next party.
                RsTemp3.Close()

                RsTemp1.MoveNext()
            Loop
            RsTemp1.Close()

        End If

        ' On normal completion the same flags as the early exit are set and the bar is hidden.
        ' Throw_Total_Footer is left holding the column totals for the caller.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub
End Class
