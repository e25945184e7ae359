' Builds a columnar purchase analysis in a ListView, with one row per party and a quantity column
' for each selected master, optionally followed by an amount column for each. After the master
' columns come Total Qty. and, optionally, Total Amount. The single method takes all its settings
' by position from ReportFilters. It first queries master1 for the column masters, then runs one
' aggregated tran2 query ordered by item, and for each returned row runs a second totals query for
' that item. Cells build up in one reused string array, which is turned into a ListViewItem after
' each row. That item is added to the list only when the party changes, and once more after the
' loop. A call made while RefreshReport is checked and ReportReload is already True only stops the
' report, and both paths end at L4 by setting the session flags and hiding the progress bar.
Partial Public Class MixReport

    ''' <summary>
    ''' Filter positions used here: 0/1 heading group, 2/3 column masters and group filter, 4/5 MC
    ''' filter, 6 to 10 voucher or date range, 12 amount columns, 13 opening items, 14 voucher-type
    ''' choice. ReportReload is ByRef, so the caller sees the flag this method sets.
    ''' </summary>
    Sub loadPurchasePartyGroupWiseColumnarAutoconfigured(ByRef LableHading As System.Windows.Forms.Label, ByRef PrgressBar As System.Windows.Forms.ProgressBar, ByRef MastList As System.Windows.Forms.ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As System.Windows.Forms.Label, ByRef Lbl_Header3 As System.Windows.Forms.Label, ByRef Lbl_Header4 As System.Windows.Forms.Label, ByRef Lbl_Header5 As System.Windows.Forms.Label, ByRef Lbl_Footer1 As System.Windows.Forms.Label, ByRef Lbl_Footer2 As System.Windows.Forms.Label, ByRef Lbl_Footer3 As System.Windows.Forms.Label, ByRef Lbl_Footer4 As System.Windows.Forms.Label, ByRef SelectedMaster() As String, ByRef RefreshReport As System.Windows.Forms.CheckBox, ByRef ReportReload As Boolean)
        Dim m As Long


        ' In this branch nothing is built: the session flags that the row loop checks are set, the
        ' progress bar is hidden, and control falls through to L4.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.Session.tmpentercnt = True
            AppGlobals.Session.reportAbort = True
            PrgressBar.Visible = False
            System.Windows.Forms.Application.DoEvents()
        Else

            ' Set before building so that a later call with the refresh box checked takes the stop
            ' branch above.
            ReportReload = True

            LableHading.Text = "Party Wise Purchase Analysis"

            ' Columns are rebuilt from scratch because their number depends on the masters found
            ' and on the amount option.
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()

            AppGlobals.ResetReportLabels(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

            Dim masterslctquery As String

            ' "ALL" takes every mastertype 6 master used as mastercode1 in purchase rows of
            ' voucher types 2 or 10; otherwise the codes for filter 3 are used, limited to
            ' mastertype 5.
            If ReportFilters(2) = "ALL" Then
                masterslctquery = "select code, name from master1 as m where m.code in(select mastercode1 from tran2 as t where t.trantype=1 and t.vchtype in(2,10)) and mastertype=6"
            Else
                masterslctquery = "select code,name from master1 as m where m.code in(" & (AppGlobals.MasterData.MasterName2Code(ReportFilters(3), 5, 0)) & ") and mastertype=5"
            End If

            Dim rsSlctMaster As New ADODB.Recordset
            rsSlctMaster = AppGlobals.QueryExecutor.RunSqlQueryReturn(masterslctquery, 1)

            Dim i As Integer = 0
            Dim j As Integer = 0
            Dim n As Integer

            ' With the amount option each master takes two columns, its name and then "Amount", so
            ' n doubles.
            If ReportFilters(12) = "Y" Then
                n = rsSlctMaster.RecordCount * 2
            Else
                n = rsSlctMaster.RecordCount
            End If


            ' VB array bounds are inclusive, so the array has n+1 slots and its last slot stays
            ' empty. For example, 3 masters with amounts give n = 6 and slots 0 to 6, with names
            ' and "Amount" filling 0 to 5.
            Dim SelectedMasterList(n) As String
            Dim seletedMasteqty(rsSlctMaster.RecordCount) As String

            If rsSlctMaster.RecordCount > 0 Then
                For k = 0 To rsSlctMaster.RecordCount - 1
                    If ReportFilters(12) = "Y" Then
                        SelectedMasterList(i) = rsSlctMaster.Fields("name").Value
                        SelectedMasterList(i + 1) = "Amount"
                        i = i + 2
                    Else
                        SelectedMasterList(i) = rsSlctMaster.Fields("name").Value
                        i = i + 1
                    End If
                    rsSlctMaster.MoveNext()
                Next
            End If

            AppGlobals.ResetReportLabels(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

            'create column header
            MastList.Columns.Add("Group", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Unit", 100, HorizontalAlignment.Left)

            ' Length - 2 is the index just before the trailing empty slot, so exactly n master
            ' columns follow Group and Unit.
            For m = 0 To SelectedMasterList.Length - 2
                MastList.Columns.Add(SelectedMasterList(m), 100, HorizontalAlignment.Right)
            Next
            ' Resulting layout: 0 is Group, 1 is Unit, then the master columns, then Total Qty.
            ' and optionally Total Amount. With 3 masters and amounts that is 10 columns, with
            ' Total Qty. at index 8.
            MastList.Columns.Add("Total Qty.", 100, HorizontalAlignment.Right)

            If ReportFilters(12) = "Y" Then
                MastList.Columns.Add("Total Amount", 100, HorizontalAlignment.Right)
            End If

            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True

            ' Only "ALL" and "GROUP" set this heading here; any other value leaves the label
            ' untouched by this method.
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

            ' Voucher-wise ranges show the from and to numbers in filters 7 and 9. Otherwise the
            ' dates in filters 8 and 10 are shown in the company's alternative date format or as
            ' dd-MM-yyyy.
            If ReportFilters(6) = "Voucher-Wise" Then
                If AppGlobals.Session.Comp_CompanyDateType = AppGlobals.AltDateType Then
                    Lbl_Header5.Text = "Vchno. From : " & ReportFilters(7) & " To : " & ReportFilters(9)
                Else
                    Lbl_Header5.Text = "Vchno. From : " & ReportFilters(7) & " To : " & ReportFilters(9)
                End If
            Else
                If AppGlobals.Session.Comp_CompanyDateType = AppGlobals.AltDateType Then
                    Lbl_Header5.Text = "Date From : " & SqlFormatter.ToAltDateString(CDate(ReportFilters(8))) & " To : " & SqlFormatter.ToAltDateString(CDate(ReportFilters(10)))
                Else
                    Lbl_Header5.Text = "Date From : " & Format(CDate(ReportFilters(8)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(10)), "dd-MM-yyyy")
                End If
            End If

            ' Length + 11 slots always exceed the Length + 2 or Length + 3 columns built above.
            ' The array is reused for every row and is blanked only when the party changes.
            Dim arrCol(SelectedMasterList.Length + 10) As String
            Dim iCol As Integer = 0

            ' Holds the item built from the previous row's cells; it reaches the list only at a
            ' party change or after the loop.
            Dim HedOrd As New ListViewItem
            ' to select heading or master texts
            Dim mastquery As String = "select mastercode1,(select name from master1 as m where m.code=tran2.mastercode1) as Iname,(select parentgrp from master1 where code=tran2.mastercode1) as grp,mastercode2, sum(v145) as mqty,"
            mastquery = mastquery & "(select name from master1 as ms where ms.code in (select v4 from tran2 as t where t.mastercode1=tran2.mastercode1)) as unit,"
            mastquery = mastquery & "sum(v146) as aqty,sum(v147) as sqty, sum(v151) as amount,(select name from master1 where code in(select parentgrp from master1 where code=tran2.v150)) as party,(select parentgrp from master1 where code=tran2.v150) as partycode"
            ' Vouchers whose tran1 record has adjrectype 25 or 8 with vchtype 2 or 9 are left out,
            ' here and in the per-item totals query.
            mastquery = mastquery & " from tran2 where trantype=1 and vchcode not in(select vchcode from tran1 as t where t.adjrectype in(25,8) and t.vchtype in(2,9)) "

            If ReportFilters(2) = "ALL" Then
                mastquery = mastquery & ""
            ElseIf ReportFilters(2) = "GROUP" Then
                ' With the group filter only items whose parent group is the filter 3 master are
                ' kept.
                mastquery = mastquery & " and mastercode1 in(select code from master1 where parentgrp = " & (AppGlobals.MasterData.MasterName2Code(ReportFilters(3), 5, 0)) & ")"
            End If

            If ReportFilters(6) = "Voucher-Wise" Then
                ' CLng and CDate throw on text that does not convert, so the filters read for the
                ' chosen mode must hold valid numbers or dates.
                mastquery = mastquery & " and vchno>=" & CLng(ReportFilters(7)) & " and vchno<=" & CLng(ReportFilters(9)) & " "
            Else
                mastquery = mastquery & " and dated>=" & SqlFormatter.ToSqlDate(CDate(ReportFilters(8)), 0, False) & " and dated<=" & SqlFormatter.ToSqlDate(CDate(ReportFilters(10)), 0, False) & " "
            End If


            ' "Nett Purchase" and "Purchase And Purchase Return" both select voucher types 2 and
            ' 10; any other value adds no voucher-type condition.
            If ReportFilters(14) = "Nett Purchase" Then
                mastquery &= " and vchtype in(2,10)"
            ElseIf ReportFilters(14) = "Purchase And Purchase Return" Then
                mastquery &= " and vchtype in(2,10)"
            ElseIf ReportFilters(14) = "Purchase Only" Then
                mastquery &= " and vchtype=2"
            ElseIf ReportFilters(14) = "Purchase Return Only" Then
                mastquery &= " and vchtype=10"
            End If

            If ReportFilters(4) = "Y" Then
                ' Restricts rows to the MC codes produced for filter 5.
                mastquery = mastquery & " and mastercode2 in (" & (AppGlobals.MasterData.MasterName2Code(ReportFilters(5), 11, 0)) & ")"
            End If

            ' Because rows are grouped by MC and v150 as well as by item, one item can return
            ' several rows, which the cell logic below merges.
            mastquery = mastquery & "  group by mastercode1,mastercode2,v150"

            ' With filter 13 set, opening items from masteropnitem for the selected MCs are
            ' appended with zero quantities and amount.
            If ReportFilters(13) = "Y" Then
                mastquery = mastquery & " union all"
                mastquery = mastquery & " select mastercode1,(select name from master1 as m where m.code=masteropnitem.mastercode1) as Iname,mastercode2,0,(select name from master1 as ms where ms.code in (select v8 from master1 as t where t.code=masteropnitem.mastercode1)) as unit,0,0,0,0 from masteropnitem where mastercode2 in (" & (AppGlobals.MasterData.MasterName2Code(ReportFilters(5), 11, 0)) & ") order by mastercode1"
            Else
                ' Rows are ordered by item, not by party, so each change of party between
                ' consecutive rows starts a new list row. As a result, one party can appear on
                ' several list rows.
                mastquery = mastquery & " order by mastercode1"
            End If

            ' 3333333333333333333 fits in a Long and marks "nothing seen yet" for both the current
            ' party and the last matched column master.
            Dim masterval As Long = 3333333333333333333
            Dim QtyOrder As Long = 3333333333333333333
            Dim valcheck As Long = -1
            Dim QtyPLusVal As Long = 0
            Dim QtyAmount As Long = 0

            Dim rsQty As New ADODB.Recordset
            rsQty = AppGlobals.QueryExecutor.RunSqlQueryReturn(mastquery, 1)

            ' Rows are counted from 1 for the progress bar; for example, the second of 4 rows
            ' shows 50.
            AppGlobals.ReportSerialNo = 1

            ' With no rows the list keeps only its headers.
            If rsQty.RecordCount > 0 Then
                Do Until rsQty.EOF
                    ' Checked once per row; when the flag is set, the remaining rows are skipped
                    ' and the pending row is never added.
                    If AppGlobals.Session.reportAbort = True Then
                        GoTo L4
                    End If
                    PrgressBar.Value = (AppGlobals.ReportSerialNo / rsQty.RecordCount) * 100
                    AppGlobals.ReportSerialNo = AppGlobals.ReportSerialNo + 1
                    ' For the same party as the previous row, masterval becomes -850 so that the
                    ' fill block below still runs and adds to the current cells. For a different
                    ' party after the first row, the previous row's item is added first and the
                    ' cells are blanked.
                    If masterval <> 3333333333333333333 And masterval = rsQty.Fields("partycode").Value Then
                        masterval = -850
                    Else
                        If masterval <> 3333333333333333333 Then
                            MastList.Items.Add(HedOrd)

                            Dim len As Integer = SelectedMasterList.Length

                            j = 0

                            Do While j <= len
                                arrCol(j) = ""
                                j = j + 1
                            Loop
                        End If
                    End If


                    ' Runs on the first row, after a party change, and after the -850 reset. It
                    ' stores the current partycode and fills the party, unit and master cells.
                    If masterval = 3333333333333333333 Or masterval <> rsQty.Fields("partycode").Value Then
                        ' With opening items the party name is taken whenever the code differs
                        ' from the stored one; otherwise a null partycode gives an empty party
                        ' cell.
                        If ReportFilters(13) = "Y" Then
                            If masterval <> rsQty.Fields("partycode").Value Then
                                arrCol(0) = rsQty.Fields("party").Value
                            Else
                                arrCol(0) = ""
                            End If
                            masterval = rsQty.Fields("partycode").Value
                        Else
                            masterval = rsQty.Fields("partycode").Value
                            If Not IsDBNull(rsQty.Fields("partycode").Value) Then
                                arrCol(0) = rsQty.Fields("party").Value
                            Else
                                arrCol(0) = ""
                            End If
                        End If

                        If Not IsDBNull(rsQty.Fields("unit").Value) Then
                            arrCol(1) = rsQty.Fields("unit").Value & ""
                        Else
                            arrCol(1) = ""
                        End If

                        ' Master columns are found by comparing header text with the name of the
                        ' item (all masters) or of its parent group (group filter). In amount mode
                        ' the search stops before Total Amount, and the amount goes in the column
                        ' right after the match.
                        If ReportFilters(12) = "Y" Then
                            For colIdx = 2 To MastList.Columns.Count - 2
                                If ReportFilters(2) = "ALL" Then
                                    If MastList.Columns(colIdx).Text = AppGlobals.MasterData.MasterCode2Name(rsQty.Fields("mastercode1").Value) Then
                                        ' When the same master matched last time, the cell shows
                                        ' this row's value plus the value stored at the first
                                        ' match; for example, 5 then 3 gives 8. A new master
                                        ' stores its own value. The stored values are Longs, so
                                        ' they hold whole numbers.
                                        If QtyOrder <> rsQty.Fields("mastercode1").Value Then
                                            arrCol(colIdx) = NumberToWords.FormatNumeric(rsQty.Fields("mqty").Value, 2)
                                            QtyPLusVal = NumberToWords.FormatNumeric(rsQty.Fields("mqty").Value, 2)
                                            arrCol(colIdx + 1) = NumberToWords.FormatNumeric(rsQty.Fields("amount").Value, 2)
                                            QtyAmount = NumberToWords.FormatNumeric(rsQty.Fields("amount").Value, 2)
                                        Else
                                            arrCol(colIdx) = NumberToWords.FormatNumeric(rsQty.Fields("mqty").Value + QtyPLusVal, 2)
                                            arrCol(colIdx + 1) = NumberToWords.FormatNumeric(rsQty.Fields("amount").Value + QtyAmount, 2)
                                        End If
                                        QtyOrder = rsQty.Fields("mastercode1").Value
                                    End If
                                Else
                                    If MastList.Columns(colIdx).Text = AppGlobals.MasterData.MasterCode2Name(rsQty.Fields("grp").Value) Then
                                        If QtyOrder <> rsQty.Fields("grp").Value Then
                                            arrCol(colIdx) = NumberToWords.FormatNumeric(rsQty.Fields("mqty").Value, 2)
                                            QtyPLusVal = NumberToWords.FormatNumeric(rsQty.Fields("mqty").Value, 2)
                                            arrCol(colIdx + 1) = NumberToWords.FormatNumeric(rsQty.Fields("amount").Value, 2)
                                            QtyAmount = NumberToWords.FormatNumeric(rsQty.Fields("amount").Value, 2)
                                        Else
                                            arrCol(colIdx) = NumberToWords.FormatNumeric(rsQty.Fields("mqty").Value + QtyPLusVal, 2)
                                            arrCol(colIdx + 1) = NumberToWords.FormatNumeric(rsQty.Fields("amount").Value + QtyAmount, 2)
                                        End If
                                        QtyOrder = rsQty.Fields("grp").Value
                                    End If
                                End If
                            Next
                        Else
                            ' Without amounts every column from index 2 to the last, Total Qty.
                            ' included, is compared with the master name.
                            For colIdx = 2 To MastList.Columns.Count - 1
                                If ReportFilters(2) = "ALL" Then
                                    If MastList.Columns(colIdx).Text = AppGlobals.MasterData.MasterCode2Name(rsQty.Fields("mastercode1").Value) Then
                                        If QtyOrder <> rsQty.Fields("mastercode1").Value Then
                                            arrCol(colIdx) = NumberToWords.FormatNumeric(rsQty.Fields("mqty").Value, 2)
                                            QtyPLusVal = NumberToWords.FormatNumeric(rsQty.Fields("mqty").Value, 2)
                                        Else
                                            arrCol(colIdx) = NumberToWords.FormatNumeric(rsQty.Fields("mqty").Value + QtyPLusVal, 2)
                                        End If
                                        QtyOrder = rsQty.Fields("mastercode1").Value
                                    End If
                                Else
                                    If MastList.Columns(colIdx).Text = AppGlobals.MasterData.MasterCode2Name(rsQty.Fields("grp").Value) Then
                                        If QtyOrder <> rsQty.Fields("grp").Value Then
                                            arrCol(colIdx) = NumberToWords.FormatNumeric(rsQty.Fields("mqty").Value, 2)
                                            QtyPLusVal = NumberToWords.FormatNumeric(rsQty.Fields("mqty").Value, 2)
                                        Else
                                            arrCol(colIdx) = NumberToWords.FormatNumeric(rsQty.Fields("mqty").Value + QtyPLusVal, 2)
                                        End If
                                        QtyOrder = rsQty.Fields("grp").Value
                                    End If
                                End If
                            Next
                        End If
                    End If

                    ' Totals for the current item over the same range and voucher types, without
                    ' the party, MC or group conditions of the main query.
                    Dim mastquery1 As String = "select sum(v145) as mqty,sum(v146) as aqty,sum(v147) as sqty, sum(v151) as amount from tran2"
                    mastquery1 = mastquery1 & " where trantype=1 and vchcode not in(select vchcode from tran1 as t where t.adjrectype in(25,8) and t.vchtype in(2,9)) and mastercode1=" & rsQty.Fields("mastercode1").Value & ""


                    If ReportFilters(6) = "Voucher-Wise" Then
                        mastquery1 = mastquery1 & " and vchno>=" & CLng(ReportFilters(7)) & " and vchno<=" & CLng(ReportFilters(9)) & " "
                    Else
                        mastquery1 = mastquery1 & " and dated>=" & SqlFormatter.ToSqlDate(CDate(ReportFilters(8)), 0, False) & " and dated<=" & SqlFormatter.ToSqlDate(CDate(ReportFilters(10)), 0, False) & " "
                    End If

                    If ReportFilters(14) = "Nett Purchase" Then
                        mastquery1 &= " and vchtype in(2,10)"
                    ElseIf ReportFilters(14) = "Purchase And Purchase Return" Then
                        mastquery1 &= " and vchtype in(2,10)"
                    ElseIf ReportFilters(14) = "Purchase Only" Then
                        mastquery1 &= " and vchtype=2"
                    ElseIf ReportFilters(14) = "Purchase Return Only" Then
                        mastquery1 &= " and vchtype=10"
                    End If

                    If ReportFilters(13) = "Y" Then
                        mastquery = mastquery & " union all "
                        mastquery = mastquery & "select 0 as mqty,0,0,0 as amount,0 from masteropnitem where mastercode1=" & rsQty.Fields("mastercode1").Value & ""
                    End If

                    Dim rsQty1 As New ADODB.Recordset
                    rsQty1 = AppGlobals.QueryExecutor.RunSqlQueryReturn(mastquery1, 1)

                    Dim Qty As Double
                    Dim Amount As Double

                    ' An aggregate without GROUP BY returns one row. A null sum, as when nothing
                    ' matches, in either field sets both Qty and Amount to 0.
                    Do While Not rsQty1.EOF()
                        If Not IsDBNull(rsQty1.Fields("mqty").Value) And Not IsDBNull(rsQty1.Fields("amount").Value) Then
                            Qty = rsQty1.Fields("mqty").Value
                            Amount = rsQty1.Fields("amount").Value
                        Else
                            Qty = 0
                            Amount = 0
                        End If
                        rsQty1.MoveNext()
                    Loop


                    ' Total Qty. is the second-to-last column with amounts and the last without.
                    ' With 10 columns it is index 8, and Total Amount is 9.
                    If ReportFilters(12) = "Y" Then
                        iCol = MastList.Columns.Count - 2
                    Else
                        iCol = MastList.Columns.Count - 1
                    End If

                    ' Overwritten on every row, so a party's list row shows the total of the last
                    ' item seen for it.
                    arrCol(iCol) = NumberToWords.FormatNumeric(Qty, 2)

                    If ReportFilters(12) = "Y" Then
                        arrCol(iCol + 1) = NumberToWords.FormatNumeric(Amount, 2)
                    End If


                    ' this condition is used to insert a blank row if a master changes for a particular party
                    If masterval <> rsQty.Fields("partycode").Value Then
                        MastList.Items.Add(HedOrd)
                        Dim len As Integer = SelectedMasterList.Length

                        j = 0
                        Do While j <= len
                            arrCol(j) = ""
                            j = j + 1
                        Loop
                    End If

                    ' Captures the current cells. Because the item is added only at the next party
                    ' change or after the loop, later rows for the same party replace it with a
                    ' fuller one.
                    HedOrd = New ListViewItem(arrCol)

                    rsQty.MoveNext()
                Loop

                ' The last party has no following party change, so its row is added here.
                HedOrd = New ListViewItem(arrCol)
                MastList.Items.Add(HedOrd)


                Dim len1 As Integer = SelectedMasterList.Length

                j = 0
                Do While j <= len1
                    arrCol(j) = ""
                    j = j + 1
                Loop

            End If
        End If

' Reached after a normal build, after an abort, and from the stop branch. Each time the flags are
' set and the bar hidden, and DoEvents lets the form repaint.
L4:
        AppGlobals.Session.tmpentercnt = True
        AppGlobals.Session.reportAbort = True
        PrgressBar.Visible = False
        System.Windows.Forms.Application.DoEvents()
    End Sub
End Class
