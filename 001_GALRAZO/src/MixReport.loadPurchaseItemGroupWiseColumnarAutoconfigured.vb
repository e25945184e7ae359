' Builds a columnar purchase-analysis grid in a ListView, with one line per item and one column
' (or a quantity and amount pair) per supplier, followed by item totals. A first query takes the
' column headers from master1. A second query groups tran2 rows by item and v150. A loop walks
' those rows, fills a shared text array and adds it as a ListViewItem whenever the item changes. A
' per-row aggregate query fills the Total Qty and Total Amount cells, and the progress bar,
' ReportReload flag and AppGlobals abort flags are shared with the caller.
Imports System.Math
Imports System.Drawing.Printing
Imports ADODB
Imports System.Data.SQLite

Partial Public Class MixReport

    ''' <summary>
    ''' If the refresh box is ticked and a report is already loaded, the call only stops the load in
    ''' progress. Otherwise it rebuilds columns, labels and rows from ReportFilters, which is read
    ''' by position: items 0 and 1 select the item group, 2 and 3 the column scope, 4 and 5 the MC
    ''' filter, 6 to 10 the voucher or date range, 12 the amount columns, 13 the opening items and
    ''' 14 the voucher type.
    ''' </summary>
    Public Sub loadPurchaseItemGroupWiseColumnarAutoconfigured(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, _
                                                ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, _
                                                ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, _
                                                ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim ProgressIndex As Long
        Dim Filter As String
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            System.Windows.Forms.Application.DoEvents()
        Else
            ' This is set before the build, so a later call with the refresh box ticked takes the
            ' stop-only branch; ByRef lets the caller keep the flag.
            ReportReload = True
            LableHading.Text = "Item Wise Purchase Analysis"
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()
            ResetReportLabels(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            ' "ALL" takes every mastertype 2 entry that appears as v150 on tran2 rows with
            ' trantype 1 and vchtype 2 or 10. "GROUP" takes the mastertype 1 entries whose codes
            ' MasterName2Code returns for the name in item 3. Any other value leaves Filter
            ' unassigned.
            If ReportFilters.Item(2) = "ALL" Then
                Filter = "select code,name from master1 as m where m.code in(select v150 from tran2 as t where t.trantype=1 and t.vchtype in(2,10)) and mastertype=2"
            ElseIf ReportFilters.Item(2) = "GROUP" Then
                Filter = "select code,name from master1 as m where m.code in(" & MasterData.MasterName2Code(ReportFilters.Item(3), 1, 0) & ") and mastertype=1"
            End If

            Dim RsPartyList As New ADODB.Recordset
            RsPartyList = QueryExecutor.RunSqlQueryReturn(Filter, 1)
            Dim Counter, GrCounter, NumberOfColumn As Integer
            ' With amount columns each supplier takes two slots, its name and then "Amount". For
            ' example, 3 suppliers give NumberOfColumn 6.
            If ReportFilters.Item(12) = "Y" Then
                NumberOfColumn = RsPartyList.RecordCount * 2
            Else
                NumberOfColumn = RsPartyList.RecordCount
            End If
            ' VB array bounds are upper indices, so ColName has NumberOfColumn + 1 slots and the
            ' last one stays empty; the header loop below stops at Length - 2 to skip it.
            Dim ColName(NumberOfColumn) As String
            Dim TempColName(RsPartyList.RecordCount) As String
            If RsPartyList.RecordCount > 0 Then
                ' Header texts are filled in recordset order. Later each row's partycode is turned
                ' into a name and matched against these texts, so the header text is the only link
                ' between a column and its supplier.
                For i As Integer = 0 To RsPartyList.RecordCount - 1
                    If ReportFilters.Item(12) = "Y" Then
                        ColName(Counter) = RsPartyList.Fields("name").Value
                        ColName(Counter + 1) = "Amount"
                        Counter = Counter + 2
                    Else
                        ColName(Counter) = RsPartyList.Fields("name").Value
                        Counter = Counter + 1
                    End If
                    RsPartyList.MoveNext()
                Next
            End If
            ResetReportLabels(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            ' Column layout is Group at 0, Unit at 1, supplier columns from 2, then Total Qty and
            ' optionally Total Amount. With 3 suppliers and amounts, the supplier columns are 2 to
            ' 7, Total Qty is 8 and Total Amount is 9, for 10 columns in all.
            MastList.Columns.Add("Group", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Unit", 100, HorizontalAlignment.Left)
            For i As Integer = 0 To ColName.Length - 2
                MastList.Columns.Add(ColName(i), 100, HorizontalAlignment.Right)
            Next
            MastList.Columns.Add("Total Qty.", 100, HorizontalAlignment.Right)
            If ReportFilters.Item(12) = "Y" Then
                MastList.Columns.Add("Total Amount", 100, HorizontalAlignment.Right)
            End If
            MastList.View = System.Windows.Forms.View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True
            If ReportFilters.Item(0) = "ALL" Then
                Lbl_Header2.Text = "All Groups "
            ElseIf ReportFilters.Item(0) = "GROUP" Then
                Lbl_Header2.Text = "Group Name : " & ReportFilters.Item(1)
            End If
            If ReportFilters.Item(4) = "Y" Then
                Lbl_Header4.Text = "MC : " & ReportFilters.Item(5)
            Else
                Lbl_Header4.Text = "All MCs"
            End If
            ' Voucher-wise labels show items 7 and 9 as given for either date type. Date-wise
            ' labels pass BS dates through FromBStoAD and format AD dates as dd-MM-yyyy.
            If ReportFilters.Item(6) = "Voucher-Wise" Then
                If AppGlobals.Comp_CompanyDateType = DateTypeBS Then
                    Lbl_Header5.Text = "Voucher From : " & ReportFilters.Item(7) & " To : " & ReportFilters.Item(9)
                Else
                    Lbl_Header5.Text = "Voucher From : " & ReportFilters.Item(7) & " To : " & ReportFilters.Item(9)
                End If
            Else
                If AppGlobals.Comp_CompanyDateType = DateTypeBS Then
                    Lbl_Header5.Text = "Date From : " & FromBStoAD(ReportFilters.Item(8)) & " To : " & FromBStoAD(ReportFilters.Item(10))
                Else
                    Lbl_Header5.Text = "Date From : " & Format(CDate(ReportFilters.Item(8)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters.Item(10)), "dd-MM-yyyy")
                End If
            End If
            ' text holds one line's cells by column index and is reused for every line. Its upper
            ' bound of ColName.Length + 10 stays above the highest column index, ColName.Length +
            ' 2 (9 when ColName.Length is 7).
            Dim text(ColName.Length + 10) As String
            Dim UnitIndex As Integer = 0
            Dim lstitem As New ListViewItem
            Dim MainFilter As String

            ' The main query returns one row per item and v150 value, with sums of v145 (mqty),
            ' v146, v147 and v151 (amount). Subqueries on master1 look up the item name, parent
            ' group code, group name and unit.
            MainFilter = "select mastercode1,(select name from master1 as m where m.code=tran2.mastercode1) as Iname,(select parentgrp from master1 where code=tran2.mastercode1) as grp,max(mastercode2) as mc, sum(v145) as mqty,"
            MainFilter = MainFilter & "(select name from master1 as m where m.code in(select parentgrp from master1 where code=tran2.mastercode1)) as grpname,(select name from master1 as ms where ms.code in (select v4 from tran2 as t where t.mastercode1=tran2.mastercode1)) as unit,"
            MainFilter = MainFilter & "sum(v146) as aqty,sum(v147) as sqty, sum(v151) as amount,"
            ' In ALL mode partycode is the row's v150. In GROUP mode it is the one group code from
            ' item 3, so every row maps to the single group column.
            If ReportFilters.Item(2) = "ALL" Then
                MainFilter = MainFilter & "v150 as partycode"
            ElseIf ReportFilters.Item(2) = "GROUP" Then
                MainFilter = MainFilter & "(select code from master1 where code=" & MasterData.MasterName2Code(ReportFilters.Item(3), 1, 0) & ")as partycode "
            End If
            ' Vouchers whose tran1 record has adjrectype 25 or 8 with vchtype 2 or 9 are excluded.
            ' The totals query repeats this exclusion, so the totals cover the same vouchers.
            MainFilter = MainFilter & " from tran2 where trantype=1 and vchcode not in(select vchcode from tran1 as t where t.adjrectype in(25,8) and t.vchtype in(2,9)) and"
            If ReportFilters.Item(6) = "Voucher-Wise" Then
                ' VoucherNoSqlLiteral writes the bounds as bare numbers, so vchno is compared
                ' numerically.
                MainFilter = MainFilter & " vchno>=" & VoucherNoSqlLiteral(ReportFilters.Item(7)) & " and vchno<=" & VoucherNoSqlLiteral(ReportFilters.Item(9)) & " "
            Else
                MainFilter = MainFilter & " dated>=" & MasterNo_Prefix_Suffix(CDate(ReportFilters.Item(8)), 0, False) & " and dated<=" & MasterNo_Prefix_Suffix(CDate(ReportFilters.Item(10)), 0, False) & " "
            End If
            If ReportFilters.Item(0) = "ALL" Then
                MainFilter = MainFilter & ""
            ElseIf ReportFilters.Item(0) = "GROUP" Then
                MainFilter = MainFilter & " and  Mastercode1 in (select code from master1 where parentgrp in (" & GroupCodeList(ReportFilters.Item(1)) & "-1))"
            End If
            ' "Purchase Only" maps to vchtype 2 and "Purchase Return Only" to vchtype 10. "Nett
            ' Purchase" and "Purchase And Purchase Return" both add the same clause covering both
            ' types.
            If ReportFilters.Item(14) = "Nett Purchase" Then
                MainFilter = MainFilter & " and vchtype in(2,10)"
            ElseIf ReportFilters.Item(14) = "Purchase And Purchase Return" Then
                MainFilter = MainFilter & " and vchtype in(2,10)"
            ElseIf ReportFilters.Item(14) = "Purchase Only" Then
                MainFilter = MainFilter & " and vchtype=2"
            ElseIf ReportFilters.Item(14) = "Purchase Return Only" Then
                MainFilter = MainFilter & " and vchtype=10"
            End If
            ' The MC restriction on mastercode2 applies only when item 4 is "Y".
            If ReportFilters.Item(4) = "Y" Then
                MainFilter = MainFilter & " and mastercode2 in (" & MasterData.MasterName2Code(ReportFilters.Item(5), 11, 0) & ")"
            End If
            ' Yields one row per item and supplier combination. The loop starts a new
            ' list line whenever mastercode1 differs from the previous row.
            MainFilter = MainFilter & "  group by mastercode1,v150"
            ' Opening items add zero-valued masteropnitem rows through UNION ALL. Columns line up
            ' by position with the first select, so the zeros land in mqty, aqty, sqty, amount and
            ' partycode. ORDER BY keeps each item's rows next to each other for the change
            ' detection below. This part filters on item 5 whatever item 4 holds.
            If ReportFilters.Item(13) = "Y" Then
                MainFilter = MainFilter & " union all"
                MainFilter = MainFilter & " select mastercode1,(select name from master1 as m where m.code=masteropnitem.mastercode1) as Iname,(select parentgrp from master1 where code=masteropnitem.mastercode1) as grp,mastercode2,0,(select name from master1 as m where m.code in(select parentgrp from master1 where code=masteropnitem.mastercode1)) as grpname,(select name from master1 as ms where ms.code in (select v8 from master1 as t where t.code=masteropnitem.mastercode1)) as unit,0,0,0,0 from masteropnitem where mastercode2 in (" & MasterData.MasterName2Code(ReportFilters.Item(5), 11, 0) & ") order by mastercode1"
            End If
            ' The sentinel means no row has been read yet; after that TempName holds the item code
            ' of the line being built. TempLevel holds the parent group of the last filled cell,
            ' and -1 means none for the current item.
            Dim TempName As Long = 3333333333333333333
            Dim TempLevel As Long = -1
            ' GroupQty and GroupAmount are assigned only in GROUP mode, so in ALL mode they stay
            ' 0.
            Dim GroupQty As Double = 0
            Dim GroupAmount As Double = 0
            Dim WholeData As New ADODB.Recordset
            WholeData = QueryExecutor.RunSqlQueryReturn(MainFilter, 1)
            ProgressIndex = 1
            If WholeData.RecordCount > 0 Then
                ' Rows are read once, in order. An abort jumps straight to NextLoop and skips the
                ' final flush below, so a stopped report keeps only the lines already added.
                While WholeData.EOF = False
                    If AppGlobals.reportAbort = True Then
                        GoTo NextLoop
                    End If
                    ' ProgressIndex starts at 1, so the last row reaches 100; with 4 rows the bar
                    ' shows 25, 50, 75 and 100.
                    PrgressBar.Value = ProgressIndex / WholeData.RecordCount * 100
                    ProgressIndex = ProgressIndex + 1
                    ' When the item repeats, TempName becomes -850 so the fill block still runs
                    ' and adds this supplier's cell to the same text array without flushing. When
                    ' the item changes, the line built on the previous pass is added and cells 0
                    ' to ColName.Length are cleared.
                    If TempName <> 3333333333333333333 And TempName = WholeData.Fields("mastercode1").Value Then
                        TempName = -850
                    ElseIf TempName <> 3333333333333333333 Then
                        TempLevel = -1
                        MastList.Items.Add(lstitem)
                        ' Clearing covers Group, Unit and the supplier columns only. Total Qty and
                        ' Total Amount lie past ColName.Length and are overwritten for every row
                        ' further down.
                        For GrCounter = 0 To ColName.Length
                            text(GrCounter) = ""
                        Next
                    End If
                    ' After the branch above, TempName is the sentinel, -850 or a different code,
                    ' so this block runs for every row and sets TempName back to the current item.
                    If TempName = 3333333333333333333 Or TempName <> WholeData.Fields("mastercode1").Value Then
                        If ReportFilters.Item(13) = "Y" Then
                            If TempName <> WholeData.Fields("mastercode1").Value Then
                                text(0) = WholeData.Fields("grpname").Value
                            Else
                                text(0) = ""
                            End If
                            TempName = WholeData.Fields("mastercode1").Value
                        Else
                            TempName = WholeData.Fields("mastercode1").Value
                            If IsDBNull(WholeData.Fields("mastercode1").Value) = False Then
                                text(0) = WholeData.Fields("grpname").Value
                            Else
                                text(0) = ""
                            End If
                        End If
                        ' A null unit becomes an empty cell.
                        If IsDBNull(WholeData.Fields("unit").Value) = False Then
                            text(1) = WholeData.Fields("unit").Value
                        Else
                            text(1) = ""
                        End If
                        ' The scan looks from index 2 for the header equal to this row's supplier
                        ' name, calling MasterCode2Name once per scanned column. With amounts it
                        ' stops at Count - 2, so the amount cell at ColIndex + 1 stays inside the
                        ' line.
                        If ReportFilters.Item(12) = "Y" Then
                            For ColIndex As Integer = 2 To MastList.Columns.Count - 2
                                If MastList.Columns.Item(ColIndex).Text = MasterData.MasterCode2Name(WholeData.Fields("partycode").Value) Then
                                    ' In GROUP mode, rows of the same parent group within one item
                                    ' are summed into the single group column. For example,
                                    ' supplier rows of 5 and 3 show 5.00 and then 8.00, because
                                    ' TempLevel was reset to -1 when the item started.
                                    If ReportFilters.Item(2) = "GROUP" Then
                                        If TempLevel <> WholeData.Fields("grp").Value Then
                                            text(ColIndex) = FormatDecimal(WholeData.Fields("mqty").Value, 2)
                                            GroupQty = FormatDecimal(WholeData.Fields("mqty").Value, 2)
                                            text(ColIndex + 1) = FormatDecimal(WholeData.Fields("amount").Value, 2)
                                            GroupAmount = FormatDecimal(WholeData.Fields("amount").Value, 2)
                                        Else
                                            GroupQty = GroupQty + WholeData.Fields("mqty").Value
                                            text(ColIndex) = FormatDecimal(GroupQty, 2)
                                            GroupAmount = GroupAmount + WholeData.Fields("amount").Value
                                            text(ColIndex + 1) = FormatDecimal(GroupAmount, 2)
                                        End If
                                        TempLevel = WholeData.Fields("grp").Value
                                    Else

                                        ' In ALL mode GroupQty and GroupAmount are 0, so each cell
                                        ' shows only this row's own sums.
                                        text(ColIndex) = FormatDecimal(WholeData.Fields("mqty").Value + GroupQty, 2)
                                        text(ColIndex + 1) = FormatDecimal(WholeData.Fields("amount").Value + GroupAmount, 2)
                                    End If
                                End If
                            Next
                        Else

                            ' Without amounts each supplier has one column, and the scan runs up
                            ' to the last column.
                            For ColIndex As Integer = 2 To MastList.Columns.Count - 1
                                If MastList.Columns.Item(ColIndex).Text = MasterData.MasterCode2Name(WholeData.Fields("partycode").Value) Then
                                    If ReportFilters.Item(2) = "GROUP" Then
                                        If TempLevel <> WholeData.Fields("grp").Value Then
                                            text(ColIndex) = FormatDecimal(WholeData.Fields("mqty").Value, 2)
                                            GroupQty = FormatDecimal(WholeData.Fields("mqty").Value, 2)
                                        Else
                                            GroupQty = GroupQty + WholeData.Fields("mqty").Value
                                            text(ColIndex) = FormatDecimal(GroupQty, 2)
                                        End If
                                    Else
                                        text(ColIndex) = FormatDecimal(WholeData.Fields("mqty").Value, 2)
                                    End If
                                    TempLevel = WholeData.Fields("grp").Value
                                End If
                            Next
                        End If
                    End If
                    '************************************************** Special Temp Total ************************************************


                    Dim Sql As String
                    ' This aggregate covers the current item over the same range, voucher types
                    ' and exclusion as the main query. It has no item-group or MC filter and no
                    ' supplier split, so Total Qty counts every supplier of the item.
                    Sql = "select sum(v145) as mqty,sum(v146) as aqty,sum(v147) as sqty, sum(v151) as amount from tran2"
                    Sql = Sql & " where trantype=1 and vchcode not in(select vchcode from tran1 as t where t.adjrectype in(25,8) and t.vchtype in(2,9)) and mastercode1=" & WholeData.Fields("mastercode1").Value & " "
                    If ReportFilters.Item(6) = "Voucher-Wise" Then
                        Sql = Sql & " and vchno>=" & VoucherNoSqlLiteral(ReportFilters.Item(7)) & " and vchno<=" & VoucherNoSqlLiteral(ReportFilters.Item(9)) & " "
                    Else
                        Sql = Sql & " and dated>=" & MasterNo_Prefix_Suffix(CDate(ReportFilters.Item(8)), 0, False) & " and dated<=" & MasterNo_Prefix_Suffix(CDate(ReportFilters.Item(10)), 0, False) & " "
                    End If

                    If ReportFilters.Item(14) = "Nett Purchase" Then
                        Sql = Sql & " and vchtype in(2,10)"
                    ElseIf ReportFilters.Item(14) = "Purchase And Purchase Return" Then
                        Sql = Sql & " and vchtype in(2,10)"
                    ElseIf ReportFilters.Item(14) = "Purchase Only" Then
                        Sql = Sql & " and vchtype=2"
                    ElseIf ReportFilters.Item(14) = "Purchase Return Only" Then
                        Sql = Sql & " and vchtype=10"
                    End If

                    If ReportFilters.Item(13) = "Y" Then
                        MainFilter = MainFilter & " union all "
                        MainFilter = MainFilter & "select 0 as mqty,0,0,0 as amount from masteropnitem where mastercode1=" & WholeData.Fields("mastercode1").Value & ""
                    End If
                    Dim WholeSum As New ADODB.Recordset
                    WholeSum = QueryExecutor.RunSqlQueryReturn(Sql, 1)
                    Dim TotalQty As Double
                    Dim TotalAmount As Double
                    ' An aggregate without GROUP BY gives one row. If either sum is null because
                    ' no lines match, both totals become 0.
                    While WholeSum.EOF = False
                        If IsDBNull(WholeSum.Fields("mqty").Value) = False And IsDBNull(WholeSum.Fields("amount").Value) = False Then
                            TotalQty = WholeSum.Fields("mqty").Value
                            TotalAmount = WholeSum.Fields("amount").Value
                        Else
                            TotalQty = 0
                            TotalAmount = 0
                        End If
                        WholeSum.MoveNext()
                    End While
                    ' The totals go in the last one or two columns. With 10 columns and amounts,
                    ' Total Qty is at 8 and Total Amount at 9; without amounts and with 3
                    ' suppliers there are 6 columns and Total Qty is at 5.
                    If ReportFilters.Item(12) = "Y" Then
                        UnitIndex = MastList.Columns.Count - 2
                    Else
                        UnitIndex = MastList.Columns.Count - 1
                    End If
                    text(UnitIndex) = FormatDecimal(TotalQty, 2)
                    If ReportFilters.Item(12) = "Y" Then

                        text(UnitIndex + 1) = FormatDecimal(TotalAmount, 2)
                    End If

                    '********************************************* Special Temp Total End *************************************************

                    If TempName <> WholeData.Fields("mastercode1").Value Then
                        MastList.Items.Add(lstitem)
                        For GrCounter = 0 To ColName.Length
                            text(GrCounter) = ""
                        Next
                    End If
                    ' The item is rebuilt after every row, so it holds the item's cells so far. It
                    ' is added to the list only when the next item starts or after the loop. It
                    ' keeps its own subitems, so clearing text later does not change it.
                    lstitem = New ListViewItem(text)
                    WholeData.MoveNext()
                End While

                ' This adds the last line, which no change of item would add.
                lstitem = New ListViewItem(text)
                MastList.Items.Add(lstitem)
                For GrCounter = 0 To ColName.Length
                    text(GrCounter) = ""
                Next
            End If
        End If
' Both branches end here. Because reportAbort is left True, the next build fills rows only if
' reportAbort is set back to False before that call; otherwise its first row jumps straight here.
NextLoop:
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        System.Windows.Forms.Application.DoEvents()
    End Sub

    ''' <summary>
    ''' The value is converted to Decimal and written in invariant culture, so the SQL gets a bare
    ''' number with a "." decimal separator whatever the locale. Non-numeric input throws before the
    ''' query is built; for example "125" becomes 125.
    ''' </summary>
    Private Function VoucherNoSqlLiteral(ByVal Value As Object) As String
        Return CDec(Value).ToString(System.Globalization.CultureInfo.InvariantCulture)
    End Function
End Class
