' Fills a ListView with a columnar sales analysis: one row per party, one column per item (or per
' group when a group filter is chosen), optionally paired with an amount column, then total
' columns. A first query over master1 supplies the column headings. A grouped query over tran2
' then yields one record per item, MC and v150 code, and each record writes its quantity (and
' amount) into the cell whose heading matches the item or group name. Records are merged into the
' same list row while their partycode matches the previous record's, and the row is added once the
' party changes and once more after the last record. ReportFilters is read by position throughout,
' and a call made while RefreshReport is checked and ReportReload is already True only raises the
' abort flags and returns.
Imports System.Drawing.Printing
Imports System.Math

Partial Public Class MixReport
    Public Sub loadSalesPartyGroupWiseColumnarAutoConfigured(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' Common_Procedures is this same instance, used for the date conversion below;
        ' gLocalCodeName is the shared master lookup used for every name-to-code and code-to-name
        ' conversion.
        Dim Common_Procedures As MixReport = Me
        Dim gLocalCodeName As GALRAZO.MasterService = AppGlobals.MasterData
        Dim PrgCnt As Long
        ' A call that arrives after a load (ReportReload already True) while RefreshReport is
        ' checked does not rebuild the list; it raises the abort flags, hides the progress bar and
        ' jumps to the shared exit at hell.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True : AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            GoTo hell
        End If
        ' Set before any work so that the guard above treats the report as loaded on the next
        ' call.
        ReportReload = True
        LableHading.Text = "Party Wise Sales Analysis"
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()

        commonFooter(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        Dim HeaderSqlString As String
        Dim RsTemp As ADODB.Recordset
        Dim RankCounter, Cntr1, SpaceCounter, HeadersPlusOne As Integer
        Dim MstPlusOneArray(), MstArray(), ColumnWidthArray() As String

        ' Chooses the column headings: with item 2 'ALL' they are the mastertype 6 masters that
        ' appear as mastercode1 on trantype 1 records of voucher type 9 or 3; otherwise they are
        ' the mastertype 5 masters whose codes MasterName2Code returns for the name in item 3.
        If ReportFilters.Item(2) = "ALL" Then
            HeaderSqlString = "select code, name from master1 as m where m.code in(select mastercode1 from tran2 as t where t.trantype=1 and t.vchtype in(9,3)) and mastertype=6"
        Else
            HeaderSqlString = "select code,name from master1 as m where m.code in(" & gLocalCodeName.MasterName2Code(ReportFilters.Item(3), 5, 0) & ") and mastertype=5"
        End If

        RsTemp = New ADODB.Recordset : RsTemp = QueryExecutor.RunSqlQueryReturn(HeaderSqlString, 1)
        RankCounter = 0
        Cntr1 = 0

        ' With item 12 'Y' each heading needs a second slot for its 'Amount' column, so the slot
        ' count doubles; e.g. 3 headings give 6 slots. ReDim takes an upper bound, so the array
        ' holds one spare element beyond the slots.
        If ReportFilters.Item(12) = "Y" Then HeadersPlusOne = (RsTemp.RecordCount * 2) Else HeadersPlusOne = RsTemp.RecordCount
        ReDim MstPlusOneArray(HeadersPlusOne)

        ReDim MstArray(RsTemp.RecordCount)

        If RsTemp.RecordCount > 0 Then
            ' Walks the heading recordset in order, writing the name and, when amounts are shown,
            ' 'Amount' right after it, so the slots read name, Amount, name, Amount.
            For Cntr1 = 0 To RsTemp.RecordCount - 1
                If ReportFilters.Item(12) = "Y" Then
                    MstPlusOneArray(RankCounter) = RsTemp.Fields("name").Value
                    MstPlusOneArray(RankCounter + 1) = "Amount"

                    RankCounter = RankCounter + 2
                Else
                    MstPlusOneArray(RankCounter) = RsTemp.Fields("name").Value
                    RankCounter = RankCounter + 1
                End If
                RsTemp.MoveNext()
            Next
        End If

        ' commonFooter runs again here, before the header captions are set below, so those
        ' captions are what remain on the labels.
        commonFooter(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        ' Column layout from here on: 0 Group, 1 Unit, then the heading slots, then Total Qty.
        ' and, with amounts, Total Amount; the index arithmetic below relies on this order.
        MastList.Columns.Add("Group", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("Unit", 100, HorizontalAlignment.Left)

        ' Stops at Length - 2, the last filled slot, so the spare element never becomes a column;
        ' with 6 slots the array length is 7 and indexes 0 to 5 are added.
        For Cntr As Integer = 0 To MstPlusOneArray.Length - 2
            MastList.Columns.Add(MstPlusOneArray(Cntr), 100, HorizontalAlignment.Right)
        Next
        MastList.Columns.Add("Total Qty.", 100, HorizontalAlignment.Right)
        If ReportFilters.Item(12) = "Y" Then MastList.Columns.Add("Total Amount", 100, HorizontalAlignment.Right)

        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        ' Item 0 chooses the group caption, items 4 and 5 the MC caption, and item 6 whether the
        ' period is a voucher range (items 7 and 9) or a date range (items 8 and 10).
        If ReportFilters.Item(0) = "ALL" Then Lbl_Header2.Text = "All Groups "
        If ReportFilters.Item(0) = "GROUP" Then Lbl_Header2.Text = "Group Name : " & ReportFilters.Item(1)
        If ReportFilters.Item(4) = "Y" Then Lbl_Header4.Text = "MC : " & ReportFilters.Item(5) Else Lbl_Header4.Text = "All MCs"
        If ReportFilters.Item(6) = "Voucher-Wise" Then
            If AppGlobals.Comp_CompanyDateType = CompDate_Computer Then
                Lbl_Header5.Text = "Voucher From : " & ReportFilters.Item(7) & " To : " & ReportFilters.Item(9)
            Else
                Lbl_Header5.Text = "Voucher From : " & ReportFilters.Item(7) & " To : " & ReportFilters.Item(9)
            End If
        Else
            ' For the computer date type the stored dates go through ConvertDateSqlToDDMMYYYY;
            ' otherwise they are parsed with CDate and formatted as dd-MM-yyyy.
            If AppGlobals.Comp_CompanyDateType = CompDate_Computer Then
                Lbl_Header5.Text = "Date From : " & Common_Procedures.ConvertDateSqlToDDMMYYYY(ReportFilters.Item(8)) & " To : " & Common_Procedures.ConvertDateSqlToDDMMYYYY(ReportFilters.Item(10))
            Else
                Lbl_Header5.Text = "Date From : " & Format(CDate(ReportFilters.Item(8)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters.Item(10)), "dd-MM-yyyy")
            End If

        End If

        ' ColumnWidthArray holds the cell texts of the row being built, not widths; its size
        ' leaves room past the last total column, whose index is the slot count plus 3.
        ReDim ColumnWidthArray(MstPlusOneArray.Length + 10)

        SpaceCounter = 0
        Dim lvitem As New ListViewItem
        Dim SsqlString, tempstring As String

        Dim myitemcode, PrvItemCode As Long
        Dim custgroup As Long
        Dim lnQty As Double
        Dim lnAmt As Double

        ' 3333333333333333333 marks that no party has been seen yet; it fits in a Long and is
        ' tested on the first record so that no empty row is added.
        myitemcode = 3333333333333333333
        PrvItemCode = 3333333333333333333
        custgroup = -1

        ' One record per item (mastercode1), mastercode2 and v150, with summed v145 as mqty and
        ' v19 as amount; partycode is the parent group of the v150 master and party is that
        ' group's name, and rows are keyed on partycode.
        SsqlString = "select mastercode1,(select name from master1 as m where m.code=tran2.mastercode1) as Iname,(select parentgrp from master1 where code=tran2.mastercode1) as grp,mastercode2, sum(v145) as mqty,"
        SsqlString = SsqlString & "(select name from master1 as ms where ms.code in (select v4 from tran2 as t where t.mastercode1=tran2.mastercode1)) as unit,"
        SsqlString = SsqlString & "sum(v146) as aqty,sum(v147) as sqty, sum(v19) as amount,(select name from master1 where code in(select parentgrp from master1 where code=tran2.v150)) as party,(select parentgrp from master1 where code=tran2.v150) as partycode"
        SsqlString = SsqlString & " from tran2 where trantype=1 "
        ' The heading filter is repeated here: a group filter keeps only items whose parentgrp is
        ' the chosen group, and item 6 picks the voucher number range or the date range.
        If ReportFilters.Item(2) = "ALL" Then
            SsqlString = SsqlString & ""
        ElseIf ReportFilters.Item(2) = "GROUP" Then
            SsqlString = SsqlString & " and mastercode1 in(select code from master1 where parentgrp = " & gLocalCodeName.MasterName2Code(ReportFilters.Item(3), 5, 0) & ")"
        End If
        If ReportFilters.Item(6) = "Voucher-Wise" Then
            SsqlString = SsqlString & " and vchno>=" & Val(ReportFilters.Item(7)) & " and vchno<=" & Val(ReportFilters.Item(9)) & " "
        Else
            SsqlString = SsqlString & " and dated>=" & ConvertDateForSql(CDate(ReportFilters.Item(8)), 0, False) & " and dated<=" & ConvertDateForSql(CDate(ReportFilters.Item(10)), 0, False) & " "
        End If

        ' Item 14 selects voucher types: 'Nett Sale' and 'Sales And Sales Return' both take types
        ' 9 and 3, the other two take one type each, and any other value adds no type filter.
        If ReportFilters.Item(14) = "Nett Sale" Then
            SsqlString = SsqlString & " and vchtype in(9,3)"
        ElseIf ReportFilters.Item(14) = "Sales And Sales Return" Then
            SsqlString = SsqlString & " and vchtype in(9,3)"
        ElseIf ReportFilters.Item(14) = "Sales Only" Then
            SsqlString = SsqlString & " and vchtype=9"
        ElseIf ReportFilters.Item(14) = "Sales Return Only" Then
            SsqlString = SsqlString & " and vchtype=3"
        End If

        ' With item 4 'Y' only the MC codes that MasterName2Code returns for the name in item 5
        ' are kept.
        If ReportFilters.Item(4) = "Y" Then
            SsqlString = SsqlString & " and mastercode2 in (" & gLocalCodeName.MasterName2Code(ReportFilters.Item(5), 11, 0) & ")"
        End If

        SsqlString = SsqlString & "  group by mastercode1,mastercode2,v150"

        ' With item 13 'Y' rows from masteropnitem for the item-5 MC codes are appended with zero
        ' quantities, and the whole result is ordered by mastercode1.
        If ReportFilters.Item(13) = "Y" Then
            SsqlString = SsqlString & " union all"
            SsqlString = SsqlString & " select mastercode1,(select name from master1 as m where m.code=masteropnitem.mastercode1) as Iname,mastercode2,0,(select name from master1 as ms where ms.code in (select v8 from master1 as t where t.code=masteropnitem.mastercode1)) as unit,0,0,0,0 from masteropnitem where mastercode2 in (" & gLocalCodeName.MasterName2Code(ReportFilters.Item(5), 11, 0) & ") order by mastercode1"
        End If

        Dim rsitem As New ADODB.Recordset
        ' Carry the quantity and amount of the previous record for the same item or group; as Long
        ' values they hold the CLng-rounded whole number.
        Dim PrvCodeqty, PrvCodeamt As Long

        PrvCodeqty = 0 : PrvCodeamt = 0

        rsitem = QueryExecutor.RunSqlQueryReturn(SsqlString, 1)

        PrgCnt = 1
        If rsitem.RecordCount > 0 Then
            Do While Not rsitem.EOF
                ' The fill stops at the next record whenever AppGlobals.reportAbort is True,
                ' keeping the rows already added to the list.
                If AppGlobals.reportAbort = True Then GoTo hell
                ' PrgCnt starts at 1 and is raised after use, so the bar reads 100 on the last
                ' record; e.g. the 5th of 20 records shows 25.
                PrgressBar.Value = ((PrgCnt / rsitem.RecordCount) * 100)
                PrgCnt = PrgCnt + 1
                ' Same party as the previous record: the tracked code becomes -850 so the test
                ' below sees a different code and still runs, writing this record's item into the
                ' row being built, which is not cleared.
                If myitemcode <> 3333333333333333333 And myitemcode = rsitem.Fields("partycode").Value Then
                    myitemcode = -850
                Else
                    ' A new party after the first record: the row built so far is added and the
                    ' cell texts are cleared. lvitem was rebuilt from the cells at the end of the
                    ' previous record, so it carries all of that party's items.
                    If myitemcode <> 3333333333333333333 Then
                        MastList.Items.Add(lvitem)
                        Cntr1 = 0
                        Do Until Cntr1 > MstPlusOneArray.Length
                            ColumnWidthArray(Cntr1) = ""
                            Cntr1 = Cntr1 + 1
                        Loop
                    End If
                End If
                ' Sets the party and unit cells, then the item cells; cells filled by earlier
                ' records of the same party stay, so one list row gathers every item the party
                ' bought.
                If myitemcode = 3333333333333333333 Or myitemcode <> rsitem.Fields("partycode").Value Then
                    If ReportFilters.Item(13) = "Y" Then
                        If myitemcode <> rsitem.Fields("partycode").Value Then
                            ColumnWidthArray(0) = rsitem.Fields("party").Value
                        Else
                            ColumnWidthArray(0) = ""
                        End If
                        myitemcode = rsitem.Fields("partycode").Value
                    Else
                        myitemcode = rsitem.Fields("partycode").Value
                        If (Not IsDBNull(rsitem.Fields("partycode").Value)) Then
                            ColumnWidthArray(0) = rsitem.Fields("party").Value
                        Else
                            ColumnWidthArray(0) = ""
                        End If
                    End If
                    If (Not IsDBNull(rsitem.Fields("unit").Value)) Then ColumnWidthArray(1) = rsitem.Fields("unit").Value Else ColumnWidthArray(1) = ""

                    ' With amounts the scan stops at Count - 2 (Total Qty.) and writes the amount
                    ' one column right of the matching heading; a heading matches when its text
                    ' equals the master name of the record's item (item 2 'ALL') or of the item's
                    ' parent group.
                    If ReportFilters.Item(12) = "Y" Then
                        For Cntr1 = 2 To MastList.Columns.Count - 2
                            If ReportFilters.Item(2) = "ALL" Then
                                If MastList.Columns(Cntr1).Text = gLocalCodeName.MasterCode2Name(rsitem.Fields("mastercode1").Value) Then
                                    ' When the previous matched record had the same item code, its
                                    ' carried values are added; e.g. qty 5 then 2.5 for the same
                                    ' item puts tmpdecnt of 7.5 in the cell. Otherwise the new
                                    ' values replace the carry.
                                    If PrvItemCode <> rsitem.Fields("mastercode1").Value Then
                                        ColumnWidthArray(Cntr1) = tmpdecnt(rsitem.Fields("mqty").Value, 2)
                                        PrvCodeqty = CLng(tmpdecnt(rsitem.Fields("mqty").Value, 2))
                                        ColumnWidthArray(Cntr1 + 1) = tmpdecnt(rsitem.Fields("amount").Value, 2)
                                        PrvCodeamt = CLng(tmpdecnt(rsitem.Fields("amount").Value, 2))
                                    Else
                                        ColumnWidthArray(Cntr1) = tmpdecnt(rsitem.Fields("mqty").Value + PrvCodeqty, 2)
                                        ColumnWidthArray(Cntr1 + 1) = tmpdecnt(rsitem.Fields("amount").Value + PrvCodeamt, 2)
                                    End If
                                    PrvItemCode = rsitem.Fields("mastercode1").Value
                                End If
                            Else
                                If MastList.Columns(Cntr1).Text = gLocalCodeName.MasterCode2Name(rsitem.Fields("grp").Value) Then
                                    If PrvItemCode <> rsitem.Fields("grp").Value Then
                                        ColumnWidthArray(Cntr1) = tmpdecnt(rsitem.Fields("mqty").Value, 2)
                                        PrvCodeqty = CLng(tmpdecnt(rsitem.Fields("mqty").Value, 2))
                                        ColumnWidthArray(Cntr1 + 1) = tmpdecnt(rsitem.Fields("amount").Value, 2)
                                        PrvCodeamt = CLng(tmpdecnt(rsitem.Fields("amount").Value, 2))
                                    Else
                                        ColumnWidthArray(Cntr1) = tmpdecnt(rsitem.Fields("mqty").Value + PrvCodeqty, 2)
                                        ColumnWidthArray(Cntr1 + 1) = tmpdecnt(rsitem.Fields("amount").Value + PrvCodeamt, 2)
                                    End If
                                    PrvItemCode = rsitem.Fields("grp").Value
                                End If
                            End If

                        Next
                    Else
                        ' Without amounts the scan runs to the last column and only quantities are
                        ' written, with the same carry rule as above.
                        For Cntr1 = 2 To MastList.Columns.Count - 1
                            If ReportFilters.Item(2) = "ALL" Then
                                If MastList.Columns(Cntr1).Text = gLocalCodeName.MasterCode2Name(rsitem.Fields("mastercode1").Value) Then
                                    If PrvItemCode <> rsitem.Fields("mastercode1").Value Then
                                        ColumnWidthArray(Cntr1) = tmpdecnt(rsitem.Fields("mqty").Value, 2)
                                        PrvCodeqty = CLng(tmpdecnt(rsitem.Fields("mqty").Value, 2))
                                    Else
                                        ColumnWidthArray(Cntr1) = tmpdecnt(rsitem.Fields("mqty").Value + PrvCodeqty, 2)
                                    End If
                                    PrvItemCode = rsitem.Fields("mastercode1").Value
                                End If
                            Else
                                If MastList.Columns(Cntr1).Text = gLocalCodeName.MasterCode2Name(rsitem.Fields("grp").Value) Then
                                    If PrvItemCode <> rsitem.Fields("grp").Value Then
                                        ColumnWidthArray(Cntr1) = tmpdecnt(rsitem.Fields("mqty").Value, 2)
                                        PrvCodeqty = CLng(tmpdecnt(rsitem.Fields("mqty").Value, 2))
                                    Else
                                        ColumnWidthArray(Cntr1) = tmpdecnt(rsitem.Fields("mqty").Value + PrvCodeqty, 2)
                                    End If
                                    PrvItemCode = rsitem.Fields("grp").Value
                                End If
                            End If
                        Next
                    End If
                End If
                ' The total cells come from a separate sum over tran2 for this record's item
                ' alone, with the period and voucher-type filters but no party or MC filter, so
                ' they show the item's total for the period and each later record of the party
                ' overwrites them.
                tempstring = "select sum(v145) as mqty,sum(v146) as aqty,sum(v147) as sqty, sum(v19) as amount from tran2"
                tempstring = tempstring & " where trantype=1 and mastercode1=" & rsitem.Fields("mastercode1").Value & ""
                If ReportFilters.Item(6) = "Voucher-Wise" Then
                    tempstring = tempstring & " and vchno>=" & Val(ReportFilters.Item(7)) & " and vchno<=" & Val(ReportFilters.Item(9)) & " "
                Else
                    tempstring = tempstring & " and dated>=" & ConvertDateForSql(CDate(ReportFilters.Item(8)), 0, False) & " and dated<=" & ConvertDateForSql(CDate(ReportFilters.Item(10)), 0, False) & " "
                End If

                If ReportFilters.Item(14) = "Nett Sale" Then
                    tempstring = tempstring & " and vchtype in(9,3)"
                ElseIf ReportFilters.Item(14) = "Sales And Sales Return" Then
                    tempstring = tempstring & " and vchtype in(9,3)"
                ElseIf ReportFilters.Item(14) = "Sales Only" Then
                    tempstring = tempstring & " and vchtype=9"
                ElseIf ReportFilters.Item(14) = "Sales Return Only" Then
                    tempstring = tempstring & " and vchtype=3"
                End If

                If ReportFilters.Item(13) = "Y" Then
                    SsqlString = SsqlString & " union all "
                    SsqlString = SsqlString & "select 0 as mqty,0,0,0 as amount,0 from masteropnitem where mastercode1=" & rsitem.Fields("mastercode1").Value & ""
                End If
                Dim rsitem1 As New ADODB.Recordset
                rsitem1 = QueryExecutor.RunSqlQueryReturn(tempstring, 1)
                ' The sum yields one record; if either sum is null, both quantity and amount
                ' become 0.
                Do Until rsitem1.EOF()
                    If (Not IsDBNull(rsitem1.Fields("mqty").Value)) And Not IsDBNull(rsitem1.Fields("amount").Value) Then
                        lnQty = rsitem1.Fields("mqty").Value
                        lnAmt = rsitem1.Fields("amount").Value
                    Else
                        lnQty = 0
                        lnAmt = 0
                    End If
                    rsitem1.MoveNext()
                Loop
                ' SpaceCounter is the Total Qty. index: Count - 2 when a Total Amount column
                ' follows, otherwise Count - 1.
                If ReportFilters.Item(12) = "Y" Then
                    SpaceCounter = MastList.Columns.Count - 2
                Else
                    SpaceCounter = MastList.Columns.Count - 1
                End If

                ColumnWidthArray(SpaceCounter) = tmpdecnt(lnQty, 2)

                If ReportFilters.Item(12) = "Y" Then
                    ColumnWidthArray(SpaceCounter + 1) = tmpdecnt(lnAmt, 2)
                End If

                If myitemcode <> rsitem.Fields("partycode").Value Then
                    MastList.Items.Add(lvitem)

                    Cntr1 = 0
                    Do Until Cntr1 > MstPlusOneArray.Length
                        ColumnWidthArray(Cntr1) = ""
                        Cntr1 = Cntr1 + 1
                    Loop
                End If

                ' ListViewItem takes the current cell texts as the row's subitems, so this
                ' snapshot is what gets added when the party changes or the records end.
                lvitem = New ListViewItem(ColumnWidthArray)
                rsitem.MoveNext()
            Loop

            ' After the last record the pending party row is added here, since no later party
            ' change exists to add it.
            lvitem = New ListViewItem(ColumnWidthArray)
            MastList.Items.Add(lvitem)
            Cntr1 = 0

            Do Until Cntr1 > MstPlusOneArray.Length
                ColumnWidthArray(Cntr1) = ""
                Cntr1 = Cntr1 + 1
            Loop
        End If
' Shared exit for the normal end, the abort check and the reload guard: raises both flags and
' hides the progress bar.
hell:
        AppGlobals.tmpentercnt = True : AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
        Exit Sub


    End Sub

End Class
